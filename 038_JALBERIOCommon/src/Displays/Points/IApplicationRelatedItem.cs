namespace JALBERIO.Common.Displays.Points
{
    //=======================================================================
    /// <summary>
    /// Represents an item that, if needs to, must be identified by an appli-
    /// cation relating.
    /// </summary>
    public interface IApplicationRelatedItem
    {
        /// <summary>
        /// Key used to identify the item within an application, as passed to
        /// IDisplayApplication.CheckItemUsage.
        /// </summary>
        string ItemKey { get; }
    }
    //=======================================================================
}
