/*
 * Display limits for folders and menu items, and lookup of the IFolderType for a FolderTypeEnum.
 */
namespace JALBERIO.Common.Displays.Folders
{
    public interface IFoldersInfo
    {
        int MaxFolders
        {
            get;
        }

        int MaxMenuItems
        {
            get;
        }

        int MaxMenuNameLength
        {
            get;
        }

        IFolderType GetFolderType(FolderTypeEnum type);
    }
}
