using JALBERIO.Common.Types;

namespace JALBERIO.Common.Items
{
    /// <summary>
    /// Common state of items that can be joined by connections.
    /// </summary>
    public interface IConnectionItem
    {
        /// <summary>
        /// True if this item is a ContinuationItem 
        /// It means that it could contain an item with its SourceSelected or TargeSelectedMethod equals to ProfileExported.
        /// </summary>
        bool IsContinuation { get; }

        /// <summary>
        /// True if this item is connected to an internal output.
        /// </summary>
        bool InternalConnected { get; }

        /// <summary>
        /// True if this item is connected to an external output.
        /// </summary>
        bool ExternalConnected { get; }

        /// <summary>
        /// The source selected in this item's profile
        /// </summary>
        IApplicationItem ApplicationProfileTerminalItem { get; }

        /// <summary>
        /// The actual type of the object attached to this input
        /// </summary>
        IType ConnectedType { get; }
    }
}
