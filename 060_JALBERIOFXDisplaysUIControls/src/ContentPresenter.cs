using System.Windows.Forms;

namespace JALBERIO.FX.Displays.UI.Controls
{
    /// <summary>
    /// This class swaps a ContentPanel in and out as the topmost child of the target control.
    /// </summary>
    internal class ContentPresenter
    {
        #region Private members
        private UserControl mTarget  = null;
        private ContentPanel mPnl = new ContentPanel();
        #endregion

        #region Constructor
        public ContentPresenter(UserControl  target)
        {
            mTarget  = target;
            mPnl.Dock  = DockStyle.Fill;
        }
        #endregion

        #region Public members
        public void Show()
        {
            // Controls[0] throws when the target has no children, so Show expects at least one
            // child to be present. The panel is added only when it is not already on top, which
            // stops a second Show from adding it again.
            if (mTarget.Controls[0] as ContentPanel  == null)
            {
                /// frozen control
                mTarget.SuspendLayout();
                mTarget.Controls.Add(mPnl);
                // Index 0 puts the panel first in z-order, so with Fill docking it covers the
                // other children.
                mTarget.Controls.SetChildIndex(mPnl, 0);

                /// unfreezie control
                mTarget.ResumeLayout();
            }
        }

        public void Hide()
        {
            /// frozen the control
            mTarget.SuspendLayout();
            // This removes only the content panel; when it is not present nothing is removed.
            mTarget.Controls.Remove(mPnl);
            /// unfreezie the control
            mTarget.ResumeLayout();
        }

        #endregion
    }
}
