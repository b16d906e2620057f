/*
 * Describes a page designer command. Depending on the constructor, it carries a single associated
 * point and hosting page, a snapshot of selected point elements with their bounding rectangle and
 * origin, or a mouse location with selection geometry. Handlers set CanExecute to report whether
 * the command may run. Reassigning CommandType inside the assembly resets CanExecute to false.
 */
using System;
using System.Collections.ObjectModel;
using System.Drawing;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Pages;
using JALBERIO.Common.Displays.Points;
using JALBERIO.FX.Displays.UI.Controls.Designer;

namespace JALBERIO.FX.Displays.UI.Controls
{
    public class PageDesignerEventArgs : EventArgs
    {		
	    public PageDesignerEventArgs(CommandType commandType,  IPoint associatedPoint)
	    {
		    this.CommandType = commandType;
		    mAssociatedPoint = associatedPoint;
	    }

	    public PageDesignerEventArgs(CommandType commandType,  IPoint associatedPoint, IPage hostingPage)
		    : this(commandType, associatedPoint)
	    {
		    mHostingPage = hostingPage;
	    }

	    /// <summary>
	    /// Copies the associated point of each element into SelectedPoints, and takes the rectangle
	    /// and origin from the element collection. AssociatedPoint stays null. A null collection
	    /// throws ArgumentNullException.
	    /// </summary>
	    public PageDesignerEventArgs(CommandType commandType, IPage hostingPage, UIElementCollection elements, Rectangle pasteableArea)
		    : this(commandType, null, hostingPage )
	    {		
		    if (elements == null) 
			    throw new ArgumentNullException("elements", "Elements cannot be null");
		
		
		    foreach (IPointElement element in elements)
		    {
			    mSelectedPoints.Add(element.AssociatedPoint);
		    }

		    mSelectionRectangle = elements.GetSelectionRectangle();
		    mPasteableArea = pasteableArea; 		
		    mSelectionOrigin = elements.GetSelectionOrigin();
	    }


        /// <summary>
        /// Does not chain to the other constructors, so AssociatedPoint and HostingPage stay null
        /// and SelectedPoints stays empty.
        /// </summary>
        public PageDesignerEventArgs(CommandType commandType, Location location, Rectangle selectionRectangle, Rectangle pasteableArea, Point selectionOrigin)
	    {
		    mCommandType = commandType;
		    mMouseLocation = location;
		    mSelectionRectangle = selectionRectangle;
		    mPasteableArea = pasteableArea;
		    mSelectionOrigin = selectionOrigin;
	    }


        CommandType mCommandType = CommandType.Select; // initialized to a default

	    public CommandType CommandType
	    {
		    get { return mCommandType;}
		    internal set 
            { 
                mCommandType = value;
                mCanExecute = false;
            }
        }


	    public bool CanExecute
	    {
		    get{ return mCanExecute;}
		    set{ mCanExecute = value;}
	    }
        IPoint mAssociatedPoint = null;
	    public IPoint AssociatedPoint 
	    {
		    get{return mAssociatedPoint;}
	    }


	    IPage mHostingPage = null;
	    public IPage HostingPage
	    {
		    get{return mHostingPage;}			    
	    }


	    //Lista de puntos seleccionados
      	bool mCanExecute = false;
	    Collection<IPoint> mSelectedPoints = new Collection<IPoint>();

	    /// <summary>
	    /// Returns the live collection, so handlers can read or change the selection in place.
	    /// </summary>
	    public Collection<IPoint> SelectedPoints
	    {
		    get { return mSelectedPoints; }
	    }	



	    //Lista de puntos copiados del portapapeles.
	    Collection<IPoint> mClonedPoints = new Collection<IPoint>();
	
	    /// <summary>
	    /// No constructor fills this collection; it starts empty, and callers add to the returned
	    /// instance.
	    /// </summary>
	    public Collection<IPoint> CopiedPoints
	    {
		    get{return mClonedPoints;}
	    }

	    Location mMouseLocation;
	    public Location MouseLocation
	    {
		    get{return mMouseLocation;}
	    }


	    Rectangle mSelectionRectangle = Rectangle.Empty;
	
	    public Rectangle SelectionRectangle
	    {
		    get{return mSelectionRectangle;}
	    }

	    Rectangle mPasteableArea = Rectangle.Empty;
	    public Rectangle PasteableArea
	    {
		    get{return mPasteableArea;}
	    }

	    Point mSelectionOrigin;
        public Point SelectionOrigin
	    {
		    get{return mSelectionOrigin;}
	    }
    }
}
