/*
 * Base for a drag preview that starts on its element's rectangle: callers test a move with
 * CanOffsetTo, apply it with OffsetTo, then call Commit to move the real element.
 */
using System.Drawing;

namespace JALBERIO.FX.Displays.UI.Controls.Designer
{
    public abstract class DragElement : UIElement
    {
        #region Construction

        /// <summary>
        /// Passes the rectangle as plain integers, so moving the preview leaves the associated
        /// element in place until Commit.
        /// </summary>
        public DragElement( UIElement associatedElement ) : base( associatedElement.Area.X, associatedElement.Area.Y,
                                                                  associatedElement.Area.Width, associatedElement.Area.Height )
        {
            mAssociatedElement = associatedElement;
        }

        #endregion

        #region Methods

        public abstract bool CanOffsetTo( int deltaX, int deltaY, Rectangle bounds );
        public abstract void OffsetTo( int deltaX, int deltaY );
        public abstract void Commit();

        #endregion

        #region Properties

        public UIElement AssociatedElement
        {
            get { return mAssociatedElement; }
        }

        #endregion

        #region Fields

        private UIElement mAssociatedElement;

        #endregion
    }
}
