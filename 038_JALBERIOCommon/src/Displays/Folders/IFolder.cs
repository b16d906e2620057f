/*
 * A folder of pages in a display application, with a name, a menu name, menu visibility and order,
 * a password level and a read-only folder type. Pages holds the folder's pages, while
 * CountActivePages, InactiveButtons and IsVirtual are read-only. Copy takes an eCloningMode in
 * addition to the Clone from ICloneable, and IsToExport returns a bool.
 */
using System;

using JALBERIO.Common.Displays.Accounts;
using JALBERIO.Common.Displays.Buttons;
using JALBERIO.Common.Displays.Pages;
using JALBERIO.Common.Types;

using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Utilities.Cloning;

namespace JALBERIO.Common.Displays.Folders
{
    public interface IFolder : ICloneable
    {
        string Name
        {
            get; set;
        }

        string MenuName
        {
            get; set;
        }

        bool IsVisibleInMenu
        {
            get; set;
        }

        int OrderInMenu
        {
            get; set;
        }

        ILevel PasswordLevel
        {
            get; set;
        }

        IFolderType Type
        {
            get;
        }

        ObservableSet<IPage> Pages
        {
            get;
        }


        int CountActivePages
        {
            get;
        }

        ObservableSet<IButton> InactiveButtons
        {
            get;
        }

        bool IsVirtual
        {
            get;
        }

        IFolder Copy(eCloningMode mode);

        bool IsToExport();
    }
}
