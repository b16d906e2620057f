namespace JALBERIO.Common.Types
{
    /// <summary>
    /// Unknown is 0 and comes first.
    /// </summary>
    public enum eCDBApplicationFormat
    {
        Unknown,
        Standalone,
        Intermediate,
        Distributed
    }
}
