using System.Drawing;
using System.Windows.Forms;

namespace JALBERIO.FX.Displays.UI.Controls.Designer
{	
	/// <summary>
	/// Specialized MouseEventArgs for  page designer mouse events handling.
	/// </summary>
	public class SurfaceMouseEventArgs : MouseEventArgs
	{
	
		#region Private members
		
		/// <summary>
		/// The area is stored as given; it may be null when the click did not land on a known area.
		/// </summary>
		private DisplayArea mCanvasArea = null;
		
		/// <summary>
		/// This holds whatever the caller passed, so it may be null when the click hit empty
		/// surface.
		/// </summary>
		private UIElement mClickedElement;
		
		private Point mHitPoint;
		
		private bool mMultipleSelection = false;
	
		#endregion
		
		#region Constructor
		/// <summary>
		/// Initializes a new instance of the <see> SurfaceMouseEventArgs </see>  class.
		/// </summary>
		/// <param name="buttons">The mouse button.</param>
		/// <param name="clicks">The mouse click count.</param>
		/// <param name="x">The x-coordinate of the mouse.</param>
		/// <param name="y">The y-coordinate of the mouse.</param>
		/// <param name="delta">The mouse wheel movement.</param>
		/// <param name="canvasArea">The clicked area.</param>
		/// <param name="hitTestLocation">The point was hit.</param>
		/// <param name="clickedElement">The element was clicked.</param>
		/// <param name="multipleSelection">Shows if this is the beginning of multiple selection.</param>
		public SurfaceMouseEventArgs(MouseButtons buttons, int clicks, int x, int y, int delta, DisplayArea canvasArea, Point hitTestLocation, UIElement clickedElement, bool multipleSelection) : base(buttons, clicks, x, y, delta)
		{
			// The extra values are only copied here; the base MouseEventArgs keeps the button,
			// click count, coordinates and wheel delta.
			mCanvasArea = canvasArea;
			mHitPoint = hitTestLocation;
			mClickedElement = clickedElement;
			// This is true only when the caller marks the click as the start of a multiple
			// selection.
			mMultipleSelection = multipleSelection;
		}
		#endregion
		
		#region Public members
		/// <summary>
		/// Gets the clicked <see> DisplayArea </see>.
		/// </summary>
		/// <value>
		/// The clicked <see> Area </see>.
		/// </value>
		public DisplayArea ClickedArea
		{
			get{return mCanvasArea;}
		}
		/// <summary>
		/// Gets the point being hit.
		/// </summary>
		/// <value>
		/// The hit location.
		/// </value>
		public Point HitPoint
		{
			get{return mHitPoint;}
		}		

		/// <summary>
		/// Gets the selected <see cref="UIElement"/> 
		/// </summary>
		public UIElement ClickedElement
		{
			get{return mClickedElement;}
		}
		
		/// <summary>
		/// Gets a value indicating whether mutliple selection is enabled or not.
		/// </summary>
		public  bool MultipleSelection
		{
			get{return mMultipleSelection;}
		}

		#endregion

	}
}
