using System.Collections.Generic;
using System.Linq;
using Xunit;
using Xunit.Abstractions;

// The tests drive Windows Forms (the main window, the plug-in's own thread): one at a time, by
// class name, so the plug-in domains are unloaded after the main window has loaded its images
// (Mono loses its image-stream callbacks once a domain that used them is unloaded).
[assembly: CollectionBehavior(DisableTestParallelization = true)]
[assembly: TestCollectionOrderer("BACnetUI.Tests.ByNameCollectionOrderer", "BACnetUI.Tests")]

namespace BACnetUI.Tests
{
    public class ByNameCollectionOrderer : ITestCollectionOrderer
    {
        public IEnumerable<ITestCollection> OrderTestCollections(IEnumerable<ITestCollection> testCollections)
        {
            return testCollections.OrderBy(c => c.DisplayName);
        }
    }
}
