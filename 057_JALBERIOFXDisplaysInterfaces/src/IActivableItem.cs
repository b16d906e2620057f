namespace JALBERIO.FX.Displays.Interfaces
{
    /// <summary>
    /// Represents an item that can be activated or deactivated.\n
    /// Useful for many display items because it is possible to remove an item without physically deleting it.
    /// </summary>
    public interface IActivableItem
    {
        /// <summary>
        /// Lets an item be left out without deleting it from its collection.
        /// </summary>
        bool IsActive { get; set; }
    }
}
