using System;
using System.ComponentModel;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Folders;
using JALBERIO.Common.Displays.Pages;
using JALBERIO.Common.Displays.Points;

namespace JALBERIO.FX.Displays.UI.Controls
{
    /// <summary>
    /// Interface exposed by the controls able to handle Folder and Pages 
    /// collections organized following a tree view metaphor.
    /// </summary>
    public interface IFolderExplorer : ITreeExplorer<IDisplayApplication, FolderPageEventArgs>, IEditor ,ISupportInitialize
    {
        #region Action members
			
        #region Information members provider 

        /// <summary>
        /// Gets the working mode configured of this explorer.
        /// </summary>
        WorkMode WorkingMode { get;  }
		
        #region Action members
			
        #region Command handlers
				
			
        #endregion
				

		
        #endregion

        #region Action members

        #region Command handlers
				
        /// <summary>
        /// Selects the home page.
        /// </summary>
        void SelectHomePage();

        /// <summary>
        /// Selects the given page or panel.
        /// </summary>
        /// <param name="page">The page to select.</param>
        /// <param name="point">The point to select.</param>
        void Select(IPage page, IPoint point);

        /// <summary>
        /// This method is used to update pages.
        /// </summary>
        /// <param name="page">The page to update.</param>
        void UpdatePage(JALBERIO.Common.Displays.Pages.IPage page);

        /// <summary>
        /// This method is used to update folders.
        /// </summary>
        /// <param name="folder">The folder to update.</param>
        void UpdateFolderNodeIcon(JALBERIO.Common.Displays.Folders.IFolder folder);
			
        #endregion
			
        #region Event state members
			
        #region Events 


        /// <summary>
        /// Raised when selected item is changed by a rename operation.  
        /// </summary>
        event System.EventHandler<FolderPageEventArgs> ItemRenamed;
        #endregion 
			
        #endregion
 #endregion 
        #endregion
        #endregion

    }
}
