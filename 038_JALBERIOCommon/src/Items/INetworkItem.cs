namespace JALBERIO.Common.Items
{
    /// <summary>
    /// Item of the application's network profile.
    /// </summary>
    public interface INetworkItem : IApplicationItem
    {
        /// <summary>
        /// Key of the item's point in the protocol profiles; it stays the same when Key is
        /// regenerated.
        /// </summary>
        string PointKey { get; }
    }
}
