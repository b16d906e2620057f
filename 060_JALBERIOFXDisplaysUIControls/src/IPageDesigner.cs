using System;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Pages;
using JALBERIO.Common.Displays.Points;


namespace JALBERIO.FX.Displays.UI.Controls
{
    /// <summary>
    /// Interface implemented by user controls able to design a <see cref="Page"/> class.
    /// </summary>
    public interface IPageDesigner
    {
        #region Events
      
        /// <summary>
        /// Event used to managed PageDesigner commands.
        /// </summary>
        event System.EventHandler<PageDesignerEventArgs> PreviewUserCommand;

        /// <summary>
        /// Event used to manage PageDesigner commands.
        /// </summary>
        event System.EventHandler<PageDesignerEventArgs> UserCommand;

        #endregion

        #region Action members 
        #region Init members
		
        /// <summary>
        /// Sets contents of <see cref="IPageDesigner"/> class.
        /// </summary>
        /// <param name="displayApplication">The <see cref="IDisplayApplication"/> the <see cref="IPage"/> owners.</param>
        /// <param name="pointManager">The <see cref="PointManager"/> class used to update <see cref="IPage"/> elements.</param>
        void SetContent(IDisplayApplication displayApplication, PointManager pointManager);
		
        #endregion

		
		
        #region Init/Action members
        #region Property members with control member support
			
		
        /// <summary>
        /// Gets/Sets <see cref="IPageDesigner"/> class contents.
        /// </summary>
        IPage Page
        {
            // Assigning a page replaces everything the designer shows.
            get;
            set;
        }
		
        #endregion
        #region Property members 	

        #endregion
		
		
        #region Action members 
		
        #region Action members 
		
        /// <summary>
        /// This method is used to update contents when points are changed.
        /// </summary>
        void UpdateContents();
	
        /// <summary>
        /// This method is used to add a new point to the surface.
        /// </summary>
        /// <param name="point">The <see cref="IPoint"/> to be added.</param>
        void AddPoint(IPoint point);
	
        /// <summary>
        /// This method is used to remove an existing point from the surface.
        /// </summary>
        /// <param name="point">The <see cref="IPoint"/> to be removed.</param>
        void RemovePoint(IPoint point);

        /// <summary>
        /// Selects the specified point in the screen.
        /// </summary>
        /// <param name="point">The point to select.</param>
        void SelectPoint(IPoint point);
		
        /// <summary>
        /// This method is used to refresh a point entirely.
        /// </summary>
        void RedrawFullPage();

        /// <summary>
        /// This updates the element that shows the given point in place.
        /// </summary>
        void ReplacePoint(IPoint point);
		

        #endregion
		
        #endregion
        #endregion

        /// <summary>
        /// Gets a mouse position relative to the page surface user control.
        /// </summary>
        System.Drawing.Point CurrentMousePosition { get;}

        #endregion
    }
}
