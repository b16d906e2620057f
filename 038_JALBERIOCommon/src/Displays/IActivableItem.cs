namespace JALBERIO.Common.Displays
{
    /// <summary>
    /// Identifies which items established into an item container (<see cref="JALBERIO.Utilities.Collections.Generics.ObservableSet{T}"/>)
    /// can be enabled or not.
    /// Typically used on <see cref="JALBERIO.Common.Displays.Pages.IPage"/> or <see cref="JALBERIO.Common.Displays.Folders.IFolder"/>.
    /// </summary>
    public interface IActivableItem
    {
        /// <summary>
        /// Gets or sets item activation state.
        /// </summary>
        bool IsActive
        {
            // Settable, so a page or folder can be switched off while staying in its container.
            get;
            set;
        }
    }
}
