/*
 * Wraps a NumericUpDown in a user control and paints a row of MaxDataSize boxes above it, marking
 * the last DataSize boxes as occupied. Changing the up-down value raises DataSizeChanged and
 * repaints the control. BeginInit and EndInit suspend painting and the range check on DataSize, so
 * serialized properties can be applied in any order. EndInit then reassigns DataSize so the check
 * runs once on the final values.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.ComponentModel;
using System.Drawing.Design;
using System.Security.Permissions;


namespace JALBERIO.FX.Displays.UI.Controls
{
    /// <summary>
    /// Editor that shows how many data slots a value occupies.
    /// </summary>
    public partial class DataSizeEditor : UserControl, ISupportInitialize
    {
        #region Events

        public event EventHandler DataSizeChanged;

        #endregion


        #region Construction

        public DataSizeEditor()
        {
            InitializeComponent();
        }

        #endregion


        #region Public Properties

        int mMaxDataSize = 4;
        [Category("Custom")]
        public int MaxDataSize
        {
            get { return mMaxDataSize; }
            set
            {
                // Keeps the up-down's upper bound equal to the slot count, so the spinner cannot
                // go past the number of painted boxes.
                mMaxDataSize = value;
                upDn.Maximum = mMaxDataSize;
                Invalidate();
            }
        }

        [Category("Custom")]
        public int DataSize
        {
            get { return (int)upDn.Value; }
            set
            {
                // Zero is treated as unset and replaced by the up-down's minimum, which the
                // designer sets to 1. Outside init mode, a value above MaxDataSize throws before
                // the up-down is touched.
                if (value == 0) value = (int)upDn.Minimum;
                if (!mInitMode && value > mMaxDataSize) throw new ArgumentException("Invalid value", "DataSize");
                upDn.Value = (decimal)value;
            }
        }


        Color mDataSizeColor = Color.DarkOrchid;

        [Category("Custom")]
        public Color DataSizeColor
        {
            get { return mDataSizeColor; }
            set
            {
                mDataSizeColor = value;
                if(!mInitMode)Invalidate();
            }
        }

        #endregion // Public Properties

        #region Overrided Methods

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            if (mInitMode) return;
            

            //Draw the occupppied Space
            int t = 0;
            // Each box takes an equal share of the up-down width, for example 131 / 4 = 32 pixels.
            // With the designer's Top of 33, the boxes start at y = 13, just above the spinner.
            int w = upDn.Width / (int)MaxDataSize;
            int h = upDn.Top - 20;

            Font f = new Font("Tahoma", 8.25f, FontStyle.Bold, GraphicsUnit.Point);
            int xD = (int)e.Graphics.MeasureString("X", f).Width;

            // S is the index of the first occupied box. With 4 slots and DataSize 3, S is 1, so
            // boxes 1 to 3 are filled dark blue with a wheat X, and box 0 keeps a grey X.
            int S = MaxDataSize - this.DataSize;


            for (int i = 0; i <= MaxDataSize - 1; i++)
            {

                int x = t + (i * w);
                // Centers the X in its box, using the measured glyph width, and then shifts it 2
                // pixels left.
                int xTextOffset = (x + ((w / 2) - (xD / 2))) - 2;


                Point p = new Point(xTextOffset, h+1);
                Rectangle rect = new Rectangle(x, h, w, 16);
                ControlPaint.DrawBorder3D(e.Graphics, rect);
                
                Color c = (i >= S) ? Color.Wheat : SystemColors.GrayText;

                //Fill unused space
                if (i >= S)
                {
                    Rectangle r = new Rectangle(x + 2, h + 2, w - 5, 11);
                    e.Graphics.FillRectangle(Brushes.DarkBlue, r);
                }
                    
                TextRenderer.DrawText(e.Graphics,"X",f,p, c);
            }

            f.Dispose();
        }
        #endregion // Protected

        #region Private Methods


        private void upDn_ValueChanged(object sender, EventArgs e)
        {
            OnDataSizeChanged();
            Invalidate();
        }


        protected void OnDataSizeChanged()
        {
            if (DataSizeChanged != null) DataSizeChanged(this, EventArgs.Empty);
        }
        #endregion

        #region ISupportInit implementation


        bool mInitMode = false;
        public void BeginInit()
        {
            mInitMode = true;
        }

        public void EndInit()
        {
            mInitMode = false;
            // Reassigning DataSize runs the setter now that init mode is off. A value over
            // MaxDataSize throws here, and a zero becomes the minimum.
            DataSize = DataSize;
        }
        #endregion
    }
}
