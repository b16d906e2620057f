/*
 * Provides the design surface used for MUI pages, plus an event argument type that carries a
 * single UIElement. MUI adds no drawing or layout of its own: painting is left to DisplaySurface,
 * and its IPageSurface members either return fixed values or forward to inherited surface methods.
 * The three vertical scroll properties report -1 whatever the surface holds. Row insertion always
 * moves the content down by exactly one row. Paste targets may cover the whole client area.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace JALBERIO.FX.Displays.UI.Controls.Designer
{
    public class UIElementEventArgs : EventArgs
    {
        private UIElement mElement;
        public UIElementEventArgs(UIElement element)
        {
            mElement = element;
        }

        public UIElement UIElement
        {
            get { return mElement; }
        }
    }

    public class MUI : DisplaySurface, IPageSurface
    {
        #region Component Designer generated code
        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Only the components container is created here, because the surface has no child controls
        /// of its own to set up.
        /// </summary>
        private void InitializeComponent()
        {
            components = new System.ComponentModel.Container();
        }
        #endregion

        private System.ComponentModel.IContainer components = null;

        public MUI()
        {
            InitializeComponent();
        }

        protected override void OnPaint(PaintEventArgs pe)
        {
            base.OnPaint(pe);
        }

        /// <summary>
        /// Every point type is accepted here, so the CanAdd test never blocks an add on this
        /// surface.
        /// </summary>
        public bool CanAdd(PointTypes pointType)
        {
            // Not in use for MUI
            return true;
        }

        /// <summary>
        /// This property and the two after it return -1 in every state of the surface.
        /// </summary>
        public  int  VerticalMaxScrollValue
        {
	        get { return  -1;}
        }

        public  int  VerticalLargeChange
        {
	        get { return  -1;}
        }

        public  int  VerticalSmallChange
        {
	        get { return  -1;}
        }

        public bool SupportsInsertRow
        {
            get { return true; }
        }

        /// <summary>
        /// This uses the same one-row count as InsertRow, so a true result means that exact shift
        /// can be made.
        /// </summary>
        public bool CanInsertRow
        {
            get { return CanShiftDown(1); }
        }

        public void InsertRow()
        {
            this.ShiftDown(1);
        }

        public Rectangle PasteableArea
        {
            get { return this.ClientArea; }
        }

        #region IPageSurface Members

        /// <summary>
        /// The explicit implementation invalidates the whole surface through the inherited method,
        /// so the drawing of the entire control is refreshed.
        /// </summary>
        void IPageSurface.Invalidate()
        {
            base.Invalidate();
        }

        #endregion
    }
}
