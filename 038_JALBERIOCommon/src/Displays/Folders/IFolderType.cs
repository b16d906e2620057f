/*
 * Describes a kind of folder identified by FolderTypeEnum: its default name and icon, and the
 * maximum number of pages it can hold. Flags say whether inactive buttons, enabling conditions,
 * password protection, sending to the menu, adding or removing pages, and removal are allowed.
 * Other flags say whether the folder is virtual and whether it can be linked to LEDs and buttons.
 */
using JALBERIO.Common.Displays.Buttons;
using JALBERIO.Common.Displays.Pages;

namespace JALBERIO.Common.Displays.Folders
{
    public interface IFolderType
    {
        FolderTypeEnum Id
        {
            get;
        }

        string DefaultName
        {
            get;
        }

        int MaxPagesInFolder
        {
            get;
        }

        bool AllowsInactiveButtons
        {
            get;
        }

        bool AllowsEnablingCondition
        {
            get;
        }

        bool AllowsPwdProtection
        {
            get;
        }

        bool AllowsSendToMenu
        {
            get;
        }

        bool AllowsPageAddOrRemove
        {
            get;
        }

        bool CanBeRemoved
        {
            get;
        }

        int DefaultIconId
        {
            get;
        }

        bool IsVirtual
        {
            get;
        }

        bool IsLedLinkable
        {
            get;
        }

        bool IsButtonLinkable
        {
            get;
        }
    }
}
