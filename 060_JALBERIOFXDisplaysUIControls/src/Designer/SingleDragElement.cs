/*
 * Drag preview for one element that limits moves to a drag mode (Both unless given) and to a
 * bounds rectangle; OffsetTo shifts only the preview, and Commit moves the element to it.
 */
using System.Drawing;

namespace JALBERIO.FX.Displays.UI.Controls.Designer
{
    public class SingleDragElement : DragElement
    {
        #region Construction

        public SingleDragElement( UIElement associatedElement ) : base( associatedElement )
        {
        }

        public SingleDragElement( UIElement associatedElement, UIElementDragMode allowedDragMode ) : base( associatedElement )
        {
            mAllowedDragMode = allowedDragMode;
        }

        #endregion

        #region Methods

        public override bool CanOffsetTo( int deltaX, int deltaY, Rectangle bounds )
        {
            bool result;

            // Mode None rejects every move.
            if( mAllowedDragMode == UIElementDragMode.None )
            {
                result = false;
            }
            else
            {
                int x = Area.X + deltaX;
                int y = Area.Y + deltaY;
                var newBounds = new Rectangle( x, y, Area.Width, Area.Height );

                // Tests the whole moved rectangle: with bounds (0,0,100,100), a 20-wide area at X
                // 70 moved by deltaX 20 spans 90 to 110 and falls outside.
                bool contains = bounds.Contains( newBounds );
                bool result2 = true;

                if( ! contains )
                {
                    // If the move leaves the bounds while the associated element's current
                    // rectangle lies fully inside, the move is refused; if that element already
                    // overhangs, only the new top-left corner must land inside.
                    if( ! bounds.Contains( AssociatedElement.Area) )
                    {
                        result2 = ((x >= bounds.X) && (x < (bounds.X + bounds.Width)) &&
                                             (y >= bounds.Y) && (y < (bounds.Y + bounds.Height)));
                    }
                    else
                    {
                        return false;
                    }

                }

                // Horizontal needs deltaY 0 and Vertical needs deltaX 0; the bounds result applies
                // in every mode.
                switch( mAllowedDragMode )
                {
                    case UIElementDragMode.Horizontal:
                        result = (deltaY == 0) && result2;
                        break;

                    case UIElementDragMode.Vertical:
                        result = (deltaX == 0) && result2;
                        break;

                    case UIElementDragMode.Both:
                        result = result2;
                        break;

                    default:
                        throw new System.InvalidProgramException( "Unhandled UIElementDragMode" );
                }
            }

            return result;
        }

        public override void OffsetTo( int deltaX, int deltaY )
        {
            base.Offset( deltaX, deltaY );
        }

        public override void Commit()
        {
            AssociatedElement.MoveTo( Area.X, Area.Y );
        }

        public override void Draw( Canvas canvas )
        {
            canvas.DrawDragRectangle( canvas.Graphics, Area, true );
        }

        #endregion

        #region Fields

        private UIElementDragMode mAllowedDragMode = UIElementDragMode.Both;

        #endregion
    }
}
