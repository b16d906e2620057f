using Xunit;

// Every test owns the one N2 bus port of the stand-in: run them one after the other.
[assembly: CollectionBehavior(DisableTestParallelization = true)]
