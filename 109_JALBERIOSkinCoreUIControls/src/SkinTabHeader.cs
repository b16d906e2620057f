/*
 * Displays a header with a gradient text label and an optional picture set side by side inside a
 * one-pixel flat border. The image setter hides the picture and lets the label fill the width when
 * no image is given. Otherwise it reapplies the image-position layout, which places the picture at
 * the right or left edge and fits the label into the space left over.
 */
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Drawing.Design;


namespace JALBERIO.Skin.Core.UI.Controls
{
    /// <summary>
    /// A header, tipically used as container for Page controls to display an informational header
    /// </summary>
    public class SkinTabHeader : UserControl
    {
        private IContainer components;
        private GradientLabel lblText;
        private PictureBox picHeader;

        // Settable header image position
        private HeaderImagePosition mPosition = HeaderImagePosition.Right;

        public SkinTabHeader()
        {
            InitializeComponent();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            picHeader = new PictureBox();
            lblText = new GradientLabel();
            ((ISupportInitialize)picHeader).BeginInit();
            SuspendLayout();
            // picHeader
            picHeader.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Right;
            picHeader.BackColor = Color.PaleGoldenrod;
            picHeader.Location = new Point(313, 1);
            picHeader.Margin = new Padding(0);
            picHeader.Name = "picHeader";
            picHeader.Size = new Size(188, 48);
            picHeader.SizeMode = PictureBoxSizeMode.StretchImage;
            picHeader.TabIndex = 1;
            picHeader.TabStop = false;
            // lblText
            lblText.Anchor = AnchorStyles.Top | AnchorStyles.Bottom |
                AnchorStyles.Left | AnchorStyles.Right;
            lblText.Angle = 90;
            lblText.EndColor = SystemColors.Control;
            lblText.Location = new Point(1, 1);
            lblText.Margin = new Padding(0);
            lblText.Name = "lblText";
            lblText.Size = new Size(312, 48);
            lblText.StartColor = Color.LightBlue;
            lblText.TabIndex = 0;
            lblText.Text = "Hello world!";
            lblText.TextAlign = ContentAlignment.MiddleCenter;
            // SkinTabHeader
            AutoScaleDimensions = new SizeF(6F, 13F);
            AutoScaleMode = AutoScaleMode.Font;
            Controls.Add(picHeader);
            Controls.Add(lblText);
            Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            MinimumSize = new Size(251, 50);
            Name = "SkinTabHeader";
            Size = new Size(502, 50);
            ((ISupportInitialize)picHeader).EndInit();
            ResumeLayout(false);
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            // Only the flat border is drawn here; the label and picture paint themselves as child
            // controls.
            ControlPaint.DrawBorder3D(e.Graphics, this.ClientRectangle, Border3DStyle.Flat);
        }

        [
        Category("Skin"),
        Description("Label used to display tab Text"),
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),
        ]
        public GradientLabel GradientLabel
        {
            // Exposes the inner label for styling, while Hidden keeps the designer from
            // serializing it as a property.
            get { return lblText; }
        }

        // The header image
        [
        Category("Skin"),
        Description("Label used to display tab Text"),
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),
        ]
        public Image HeaderImage
        {
            get { return picHeader.Image; }
            set
            {
                picHeader.Image = value;
                picHeader.Visible = (value != null);
                // With no image, the label spans the width less both border pixels: 502 gives a
                // width of 500 at (1,1).
                if (value == null)
                {
                    lblText.Width = Width - 2;
                    lblText.Location = new Point(1, 1);
                }
                else
                {
                    // The label gets the width the picture leaves free before layout runs, because
                    // the Left branch derives the picture width from it.
                    lblText.Width = Width - picHeader.Width;
                    // Assigning the current value back re-runs the setter's layout for the side
                    // already chosen.
                    ImagePosition = ImagePosition;
                }
            }
        }

        // The header image position
        [
        Category("Skin"),
        Description("Header image position"),
        DefaultValue(typeof(HeaderImagePosition), "Right")
        ]
        public HeaderImagePosition ImagePosition
        {
            get { return mPosition; }
            set
            {
                mPosition = value;
                if (mPosition == HeaderImagePosition.Right)
                {
                    lblText.Location = new Point(1, 1);
                    lblText.Anchor = AnchorStyles.Top | AnchorStyles.Bottom |
                        AnchorStyles.Left | AnchorStyles.Right;
                    picHeader.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Right;
                    // The picture keeps its width and stops one pixel short of the edge, and the
                    // label ends where it starts: picture 188 in 502 gives x 313, label 312.
                    picHeader.Location = new Point(Width - picHeader.Width - 1, 1);
                    lblText.Width = picHeader.Left - 1;
                }
                else // Left
                {
                    picHeader.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left;
                    picHeader.Location = new Point(1, 1);
                    // The picture takes whatever width the label leaves. Label 314 in 502 gives a
                    // picture width of 188, and the label then starts at 188 with width 502 - 188
                    // - 1 = 313.
                    picHeader.Width = Width - lblText.Width;
                    lblText.Left = picHeader.Width;
                    lblText.Width = Width - lblText.Left - 1;
                    lblText.Anchor = AnchorStyles.Top | AnchorStyles.Bottom |
                        AnchorStyles.Left | AnchorStyles.Right;
                }
            }
        }
    }
}
