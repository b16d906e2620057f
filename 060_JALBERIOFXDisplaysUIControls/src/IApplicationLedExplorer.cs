using System;
using JALBERIO.Common.Displays;

namespace JALBERIO.FX.Displays.UI.Controls
{
    /// <summary>
    /// This interface is exposed by the control able to handle collections of 
    /// <see cref="IApplicationLed"/> organized in a tree view element.
    /// </summary>
    /// <remarks>
    /// This control is used to organize led items following led issue.
    /// </remarks>
    public interface IApplicationLedExplorer : ITreeExplorer <IDisplayApplication, ApplicationLedEventArgs>, IEditor ,System.ComponentModel.ISupportInitialize
    {
        #region Action members
		
        #region Information members provider 

        #region Action members
			
        #region Event state members 

        /// <summary>
        /// This method is used to suspend tree internal eventhandlers.
        /// </summary>
        /// <remarks>
        /// It is used to suspend tree internal eventhandlers in
        /// order to programmatically select tree items.
        /// </remarks>
        void SuspendEventHandlers();

        /// <summary>
        /// This method is used to resume events after selection programmatically.
        /// </summary>
        void ResumeEventHandlers();

        #endregion

        /// <summary>
        /// This method is  used to refresh the association texts.
        /// </summary>
        /// <remarks>
        /// teh method is used to refresh association texts if led source object has changed.
        /// </remarks>
        void RefreshAssociations();
        #endregion

        #endregion
        #endregion
    }
}
