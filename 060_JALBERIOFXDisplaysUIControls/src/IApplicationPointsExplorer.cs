using System.Collections.Generic;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Items;
using JALBERIO.Common.Types;


namespace JALBERIO.FX.Displays.UI.Controls
{
    /// <summary>
    /// Inteface exposed by controls able to handle <see cref="ApplicationItem.IApplicationItem"/> collections 
    /// which are organized in union of an <see cref="IDeviceInfo"/> and a list of <see cref="ApplicationPoint"/> sorted by 
    /// a group type.
    /// </summary>
    /// <remarks>
    /// This control is used to organize application items following device structure.
    /// </remarks>
    public interface IApplicationPointsExplorer : ITreeExplorer <IDisplayApplication, ApplicationItemEventArgs>, IEditor ,System.ComponentModel.ISupportInitialize
    {
        #region Action members
			
        #region Information members provider 
			
        #region Init state members
				
        #region Command handlers


        #endregion
				
        #endregion

        #region Action members

        #region Command handlers
				
        /// <summary>
        /// This method is used to set the displayed application.
        /// </summary>
        /// <param name="content">The <see cref="IDisplayApplication"/> on which this control will work.</param>
        /// <param name="workMode">The working mode to use.</param>
        /// <param name="pointView">The starting view.</param>
        /// <param name="typeFilter">The displayed point type.</param>
        /// <remarks>
        /// This method is used to set/reload application Items contents.
        /// </remarks>
        void SetContent(IDisplayApplication content, WorkMode workMode, PointView pointView, IType typeFilter);

        /// <summary>
        /// This overload also chooses between single and multi selection, which is reported by
        /// IsMultiselect.
        /// </summary>
        void SetContent(IDisplayApplication content, WorkMode workMode, PointView pointView, IType typeFilter, bool multiSelect);

        /// <summary>
        /// Gets if explorer is in multi select mode.
        /// </summary>
        bool IsMultiselect { get; }

        /// <summary>
        /// Gets if there are selected points.
        /// </summary>
        bool HasSelectedPoints { get; }
        #region Information providers 
			

        /// <summary>
        /// Gets a list of the selected <see cref="IApplicationItem"/>.
        /// </summary>
        List<IApplicationItem> GetApplicationItems();
		
        /// <summary>
        /// Clears notes selection.
        /// </summary>
        void ClearSelection();
        #endregion

        #endregion

        #endregion 
        #endregion
        #endregion
    }
}
