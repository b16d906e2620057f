using System;
using System.Drawing;

namespace JALBERIO.FX.Displays.UI.Controls.Designer
{
    /// <summary>
    /// Defines  the common behavior of a control able to handle a surface divided in two <see cref="DisplayCanvasArea2.Header"/>  and 
    /// <see cref="DisplayCanvasArea2.Client"/> areas suitable to contains <see cref="UIElement"/>.
    /// </summary>
    interface IPageSurface
    {
        #region In/Out members

        #region Information members

        #region Properties members provider 
		
			
        /// <summary>
        /// Gets all elements in the page.
        /// </summary>
         UIElementCollection UIElements
        {
            // This holds every element on the page. SelectedElements holds only the selected ones.
            get;
        }

        /// <summary>
        ///  Gets a listo of the defined areas. 
        /// </summary>
        AreaCollection Areas
        {
            get;
        }
		
        #endregion

        /// <summary>
        /// Invalidates the surface, causing it to be redrawn.
        /// </summary>
        void Invalidate();

        /// <summary>
        /// Updates the elements displayed on the surface.
        /// </summary>
        void UpdateElements();

        #region Events members

        /// <summary>
        /// Occurs when the user double clicks on UIELement.
        /// </summary>
        event EventHandler<UIElementEventArgs> UIElementDoubleClick;

        /// <summary>
        /// Occurs when user press Enter key on a selected <see cref="UIElement"/>.
        /// </summary>
        event EventHandler<UIElementKeyPressEventArgs> UIElementEnterKeyPressed;

        /// <summary>
        /// Raised when  right mouse click on <see cref="UIElement"/>.
        /// </summary>
        event EventHandler<SurfaceMouseEventArgs> MouseRightClick;

        /// <summary>
        /// Raised when  left mouse click on <see cref="UIElement"/>.
        /// </summary>
        event EventHandler<SurfaceMouseEventArgs> MouseLeftClick;

        /// <summary>
        /// Occurs during mouse move.
        /// </summary>
        event EventHandler<CellMouseEventArgs> CellMouseMove;

        /// <summary>
        /// Occurs when element is selected by user.
        /// </summary>
        event EventHandler<UIElementEventArgs> UIElementSelected;

        /// <summary>
        /// Occurred when pressed the DELETE key with a <see cref="UIElement"/> selected.
        /// </summary>
        event EventHandler<System.EventArgs> UIElementDeleteKeyPressed;

        /// <summary>
        /// Rised when mouse leaves the surface.
        /// </summary>
        event EventHandler <System.EventArgs> MouseLeave;

        /// <summary>
        /// Raised when  user request an element copy.
        /// </summary>
        event EventHandler<System.EventArgs> RequestCopy;

        /// <summary>
        /// Raised when  user request an element cut.
        /// </summary>
        event EventHandler<System.EventArgs> RequestCut;

        /// <summary>
        /// Raised when  user request an element paste.
        /// </summary>
        event EventHandler<System.EventArgs> RequestPaste;

        /// <summary>
        /// Occurs when  the user scrolls the vertical scrollbar of the page.
        /// </summary>
        event EventHandler<System.EventArgs> VerticalScrolled;
        #endregion
		
        #endregion

        #region Action members

        #region Information members pure_provider
			
        /// <summary>
        /// Returns the last point clicked.
        /// </summary>
        Point MouseClickLocation { get; }
        #endregion

        #endregion
        #region Action members
		
        /// <summary>
        /// Aligns the selected <see cref="UIElement"/> to the given <see cref="Alignment"/> value.
        /// </summary>
        /// <param name="alignMode">The alignment mode.</param>
        void Align(Alignment alignMode);
		
        /// <summary>
        /// This method is used to fit points in specified areas.
        /// </summary>
        void Fit();

        #region Property members 	
       
        /// <summary>
        /// Gets a collection with all selected elements.
        /// </summary>
        /// <value>
        /// A  <see cref="UIElementCollection"/>  containing the selected elements.
        /// If no <see cref="UIElement"/>  is selected the collection will be empty.
        /// </value>
        UIElementCollection SelectedElements
        {
            // This collection is empty when nothing is selected, never null.
            get;
        }

 
        /// <summary>
        /// This method is used to select a single <see cref="UIElement"/>.
        /// </summary>
        /// <param name="element">The element to select.</param>
        void SelectUIElement(UIElement element);

        /// <summary>
        /// This method is used to determine if a <see cref="CustomPanel"/>  can be added
        /// in the current rows given the selected <see cref="PointTypes"/>.
        /// </summary>
        /// <param name="pointType">The <see cref="PointTypes"/> to check.</param>
        bool CanAdd(PointTypes pointType);

        /// <summary>
        /// Gets/Sets the page designer grid visibility state.
        /// </summary>
        bool Grid
        {
            get;
            set;
        }
        #endregion

        #region Property members with control member support 

        /// <summary>
        /// Gets a value indicating whether pageSurface can scroll vertically.
        /// </summary>
        bool CanScrollVertically
        {
            get;
        }

        /// <summary>
        /// Gets the upper limit for pageSurface vertical scrollbar.
        /// </summary>
        int VerticalMaxScrollValue
        {
            get;
        }

        /// <summary>
        /// Gets the vertical scrollbar "pagedown" velocity value.
        /// </summary>
        int VerticalLargeChange
        {
            get;
        }

        
        /// <summary>
        /// Gets the vertical scrollbar "line down" velocity value.
        /// </summary>
        int VerticalSmallChange
        {
            get;
        }
        #endregion
		
        #region Action members 
	
        /// <summary>
        /// Check this before calling InsertRow, along with CanInsertRow.
        /// </summary>
        bool SupportsInsertRow
        {
            get;
        }

        void InsertRow();

        bool CanInsertRow
        {
            get;
        }
		
        /// <summary>
        /// This is the current vertical offset used by MoveUp and MoveDown.
        /// </summary>
        int  OffsetY
        {
            get;
        }

        void MoveUp(int rows);

        void MoveDown(int rows);

        /// <summary>
        /// This is the area where pasted elements may be placed.
        /// </summary>
        System.Drawing.Rectangle PasteableArea
        {
            get;
        }

        /// <summary>
        /// Gets a value telling the cursor position. It is used to get the paste cell in terms of character position.
        /// </summary>
        Point CurrentMousePosition
        {
            // The position is measured in characters and is used to pick the paste cell.
            get;
        }

        #endregion
        #endregion

        #endregion
    }
}
