namespace JALBERIO.Common.Items
{
    /// <summary>
    /// Interface that defines a connectable source
    /// </summary>
    public interface ISource : IConnectionItem
    {
        /// <summary>
        /// Return a clone of this collection
        /// </summary>
        /// <returns></returns>
        ITargets Targets { get; }
    }
}
