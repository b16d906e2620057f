/*
 * Describes a named folder of pages with its menu settings, password level and type, plus a set of
 * inactive buttons.
 */
using System;
using JALBERIO.Common.Collections;
using JALBERIO.FX.Displays.Interfaces.Accounts;
using JALBERIO.FX.Displays.Interfaces.Buttons;
using JALBERIO.FX.Displays.Interfaces.Pages;

namespace JALBERIO.FX.Displays.Interfaces.Folders
{
    /// <summary>
    /// A Folder represents a set of IPage(s), named with a personalized string.
    /// </summary>
    public interface IFolder : ICloneable
    {
        string Name { get; set; }

        string MenuName { get; set; }

        bool IsVisibleInMenu { get; set; }

        int OrderInMenu { get; set; }

        ILevel PasswordLevel { get; set; }

        /// <summary>
        /// The folder type carries the limits this folder works under, such as MaxPagesInFolder and
        /// AllowsPwdProtection.
        /// </summary>
        IFolderType Type { get; }

        GenericSet<IPage> Pages { get; }

        int CountActivePages { get; }

        GenericSet<IButton> InactiveButtons { get; }

        bool IsVirtual { get; }

        /// <summary>
        /// The CloningMode argument decides how the copy is made.
        /// </summary>
        IFolder Copy(CloningMode mode);

        bool IsToExport();
    }
}
