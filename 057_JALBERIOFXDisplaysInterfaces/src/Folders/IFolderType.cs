namespace JALBERIO.FX.Displays.Interfaces.Folders
{
    /// <summary>
    /// Represents a type of IFolder
    /// </summary>
    public interface IFolderType
    {
        /// <summary>
        /// The type's limits and permissions apply to every folder of this type.
        /// </summary>
        FolderTypeEnum Id { get; }

        /// <summary>
        /// Gets the name of the type.
        /// </summary>
        string DefaultName { get; }

        /// <summary>
        /// Upper bound on the pages a folder of this type may hold.
        /// </summary>
        int MaxPagesInFolder { get; }

        bool AllowsInactiveButtons { get; }

        bool AllowsEnablingCondition { get; }

        bool AllowsPwdProtection { get; }

        bool AllowsSendToMenu { get; }

        bool AllowsPageAddOrRemove { get; }

        /// <summary>
        /// Gets a value indicating whether this instance can be removed.\n
        /// If it's false, the corresponding folder will be mandatory in display app.
        /// </summary>
        /// <value>
        /// 	<c>true</c> if this instance can be removed; otherwise, <c>false</c>.
        /// </value>
        bool CanBeRemoved { get; }

        int DefaultIconId { get; }

        /// <summary>
        /// Virtual folders have matching IsVirtual on IFolder.
        /// </summary>
        bool IsVirtual { get; }
        bool IsLedLinkable { get; }
        bool IsButtonLinkable { get; }
    }
}
