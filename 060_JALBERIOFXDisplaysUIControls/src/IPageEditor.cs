using System;
using JALBERIO.Common.Collections;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Pages;
using JALBERIO.Common.Types;
namespace JALBERIO.FX.Displays.UI.Controls
{
    /// <summary>
    /// Interface exposed by controls able to handle graphical properties of a page.
    /// </summary>
    public interface IPageEditor : IEditor ,System.ComponentModel.ISupportInitialize, IContentReplace
    {
        #region Events 
        /// <summary>
        /// Raised when page has changed its model state.
        /// </summary>
        event System.EventHandler PageStatusChanged;
        #endregion 

        #region Action members

        #region Information members 
		
        #region Init state members with reference member support
				
        /// <summary>
        /// This method is used to set the contents of user interface.
        /// </summary>
        /// <param name="timeouts">The timeouts to be shown.</param>
        /// <param name="entryStates">Available entrt states.</param>
        /// <param name="charactersInfo">Information on entered character.</param>
        void SetContents(GenericSet<ITimeout> timeouts, GenericSet<IState> entryStates, ICharactersInfo charactersInfo);
		
        /// <summary>
        /// Gets / Sets the text contained I page name text box.
        /// </summary>
        string PageName
        {
            get;
            set;
        }

        /// <summary>
        /// Gets / Sets the selected <see cref="State"/> . 
        /// </summary>
        IState EntryState
        {
            get;
            set;
        }

        /// <summary>
        /// Gets / Sets the selected timeout.
        /// </summary>
        ITimeout Timeout
        {
            get;
            set;
        }

        #endregion
        #region Property members with reference member support
             #region Action members 
        #region Command handlers

        #endregion
        #endregion

        #region Action members 
		
        /// <summary>
        /// Gets the page designer.
        /// </summary>
        IPageDesigner Designer
        {
            get;
        }

        /// <summary>
        /// This method is used to change menu caption on right of designer.
        /// </summary>
        /// <param name="caption">The value to display.</param>
        void SetMenuCaption(string caption);

        /// <summary>
        /// This method i used to change the visibility state of timeout feature.
        /// </summary>
        /// <param name="visible">The value to set.</param>
        void SetTimoutVisible(bool visible);
        #endregion

        #endregion
        #region Init members 

		
        #endregion

        #endregion

        #endregion
    }
}
