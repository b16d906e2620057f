/*
 * A builder that creates new folders and new pages.
 */
using JALBERIO.Common.Displays.Pages;

namespace JALBERIO.Common.Displays.Folders
{
    public interface IFolderBuilder : IBuilder
    {
        IFolder CreateFolder();

        IPage CreatePage();
    }
}
