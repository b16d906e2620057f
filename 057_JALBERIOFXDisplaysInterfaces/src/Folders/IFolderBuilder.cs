using JALBERIO.Common;
using JALBERIO.FX.Displays.Interfaces.Pages;

namespace JALBERIO.FX.Displays.Interfaces.Folders
{
    /// <summary>
    /// Represents an IFolder builder.
    /// </summary>
    public interface IFolderBuilder : IBuilder
    {
        /// <summary>
        /// Creates an IFolder with all default values.
        /// </summary>
        IFolder CreateFolder();

        /// <summary>
        /// Pages created here are then added to a folder's Pages.
        /// </summary>
        IPage CreatePage();
    }
}
