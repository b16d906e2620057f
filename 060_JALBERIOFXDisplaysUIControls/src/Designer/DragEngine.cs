using System;
using System.Collections.ObjectModel;

namespace JALBERIO.FX.Displays.UI.Controls.Designer
{
    /// <summary>
    /// Represents a collection of DragElements
    /// </summary>
    internal class DragEngine : Collection<UIElement>
    {
        #region DragEngine.QueryDragConfirm Delegate
        /// <summary>
        /// Represents a delegate callback for verifying whether a DragElement is consistent for begin dragged.
        /// </summary>
        /// <param name="element">The DragElement that is to be confirmed</param>
        /// <returns>True to allow the drag behaviour, false to disallow</returns>
        public delegate bool QueryDragConfirm(DragElement element);
        #endregion

        #region Private fields
        
        /// <summary>
        /// Indicates whether dragging is currently in effect
        /// </summary>
        private bool mIsDragging = false;

        /// <summary>
        /// Indicates whether dragged elements be allowed to overlap each other while dragging
        /// </summary>
        private bool mAllowOverlap = false;

        /// <summary>
        /// Represents a delegate callback for verifying whether a DragElement is consistent for begin dragged.
        /// </summary>
        private QueryDragConfirm mDragConfirm = null;

        /// <summary>
        /// Indicates the current position on the drag path
        /// </summary>
        private System.Drawing.Point mCurrentPosition = new System.Drawing.Point();
        #endregion

        #region Public properties
        /// <summary>
        /// Gets a value indicating whether dragging is currently in effect
        /// </summary>
        public bool IsDragging
        {
            get { return mIsDragging; }
        }

        #endregion

        #region Public methods

        /// <summary>
        /// Begin dragging elements
        /// </summary>
        /// <param name="point">The grip-point where the drag action begins.</param>
        /// <param name="allowOverlap">True to allow the dragging elements to overlap, false to disallow.</param>
        /// <param name="dropConfirmCallback">The callback confirming each moved element.</param>
        public void BeginDrag(System.Drawing.Point point, bool allowOverlap, QueryDragConfirm dropConfirmCallback)
        {
            // Mark starting point
            mCurrentPosition = point;

            // Initialize overlaping status
            mAllowOverlap = allowOverlap;

            // Start dragging
            mIsDragging = true;

            // Keep the confirm callback
            mDragConfirm = dropConfirmCallback;
        }

        /// <summary>
        /// Move the elements relative to their current position while checking that they can be moved within the given view area.
        /// Return false otherwise.
        /// </summary>
        /// <param name="currentPoint">The points where we are now</param>
        /// <param name="currentViewArea">The place we drag over</param>
        public bool MoveRelative(System.Drawing.Point currentPoint, System.Drawing.Rectangle currentViewArea)
        {
            // The offset is taken from the last accepted position. For example, position (10,4)
            // and cursor (13,4) give offx=3, offy=0.
            int offx = currentPoint.X - mCurrentPosition.X;
            int offy = currentPoint.Y - mCurrentPosition.Y;
            // No movement counts as success, and the confirm callback is not called.
            if (offx == 0 && offy == 0)
                return true;

            // The first pass checks every element against the view area before any is moved, so a
            // blocked element stops the step with nothing moved. Every item must be a DragElement
            // or the cast throws.
            foreach (UIElement item in Items)
            {
                DragElement element = (DragElement)item;
                if (element.CanOffsetTo(offx, offy, currentViewArea) == false)
                    return false;
            }

            foreach (UIElement item in Items)
            {
                DragElement element = (DragElement)item;
                element.OffsetTo(offx, offy);

                // BeginDrag must have supplied the callback before MoveRelative is called.
                bool fOk = mDragConfirm(element);
                // Every element moved so far is moved back. The drag position is not advanced, so the next
                // call measures its offset from the same point.
                if (fOk == false)
                {
                    // We can't move there, undo the move of this element and of those moved before it
                    foreach (UIElement moved in Items)
                    {
                        ((DragElement)moved).OffsetTo(-offx, -offy);
                        if (ReferenceEquals(moved, item))
                            break;
                    }

                    // We return false so we can interrup next move
                    return false;
                }
            }

            // Then update the current position on the drag path
            mCurrentPosition.Offset(offx, offy);

            // The position is advanced only after every element was accepted, so each call moves
            // by the increment since the last accepted step.
            return true;
        }

        /// <summary>
        /// End current drag action
        /// </summary>
        /// <param name="displaySurface">The display surface.</param>
        public void EndDrag(DisplaySurface displaySurface)
        {
            // With no elements, the call only ends dragging.
            if (Items.Count > 0)
            {
                if (mAllowOverlap == false)
                {
                    // Check for overlap
                    foreach (UIElement item in Items)
                    {
                        DragElement element = (DragElement)item;
                        // A single overlapping element discards the whole drag: nothing is
                        // committed, and the list is cleared.
                        bool fOverlap = displaySurface.CheckOverlap(element) != null;
                        if (fOverlap)
                        {
                            // Remove elements
                            Items.Clear();

                            // End dragging
                            mIsDragging = false;

                            // Return without committing
                            return;
                        }
                    }
                }

                // Then commit all dragged elements
                foreach (UIElement item in Items)
                {
                    DragElement element = (DragElement)item;
                    // Commit happens only after the overlap pass has cleared every element.
                    element.Commit();
                }

                // Remove elements
                Items.Clear();

                // End dragging
                mIsDragging = false;

            }

            // End dragging
            mIsDragging = false;
        }
        #endregion

    }
}
