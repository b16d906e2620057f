/*
 * Shows one exception in a small error form. Setting Exception fills the message label and the
 * read-only, unwrapped details box in one step, and the gradient properties switch and colour the
 * background painted by OnPaintBackground. The OK button is both the accept and the cancel button,
 * so Enter and Escape both close the form with DialogResult.OK.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace JALBERIO.UI.Forms
{
    /// <summary>
    /// Shows an exception to the user: its message, and its type and stack trace in the details box.
    /// </summary>
    internal class ExceptionDialogForm : Form
    {
        private Exception m_oException;
        private bool m_bGradientBackground;
        private Color m_oGradientColor1 = Color.White;
        private Color m_oGradientColor2 = Color.LightSteelBlue;

        private PictureBox picIcon;
        private Label lblMessage;
        private TextBox txtDetails;
        private Button btnOK;

        public ExceptionDialogForm()
        {
            InitializeComponent();
            // The icon can only be set after InitializeComponent, because picIcon is created
            // there.
            this.picIcon.Image = SystemIcons.Error.ToBitmap();
        }

        public Exception Exception
        {
            get { return m_oException; }
            set
            {
                m_oException = value;
                // Null clears both boxes, so a form that is reused does not keep showing an
                // earlier exception.
                if (m_oException == null)
                {
                    this.lblMessage.Text = string.Empty;
                    this.txtDetails.Text = string.Empty;
                }
                else
                {
                    this.lblMessage.Text = m_oException.Message;
                    // Exception.ToString gives the type, message and stack trace, including any
                    // inner exceptions.
                    this.txtDetails.Text = m_oException.ToString();
                }
            }
        }

        public bool GradientBackground
        {
            get { return m_bGradientBackground; }
            set
            {
                m_bGradientBackground = value;
                // Invalidate repaints the background, so the change shows without waiting for
                // another paint.
                this.Invalidate();
            }
        }

        public Color GradientColor1
        {
            get { return m_oGradientColor1; }
            set
            {
                m_oGradientColor1 = value;
                this.Invalidate();
            }
        }

        public Color GradientColor2
        {
            get { return m_oGradientColor2; }
            set
            {
                m_oGradientColor2 = value;
                this.Invalidate();
            }
        }

        protected override void OnPaintBackground(PaintEventArgs e)
        {
            // A gradient brush cannot be built on an empty rectangle, which a minimized form has,
            // so that case falls back to the plain background.
            if (m_bGradientBackground && this.ClientRectangle.Width > 0 && this.ClientRectangle.Height > 0)
            {
                using (LinearGradientBrush oBrush = new LinearGradientBrush(this.ClientRectangle, m_oGradientColor1, m_oGradientColor2, LinearGradientMode.Vertical))
                {
                    e.Graphics.FillRectangle(oBrush, this.ClientRectangle);
                }
            }
            else
            {
                base.OnPaintBackground(e);
            }
        }

        private void InitializeComponent()
        {
            this.picIcon = new PictureBox();
            this.lblMessage = new Label();
            this.txtDetails = new TextBox();
            this.btnOK = new Button();
            ((System.ComponentModel.ISupportInitialize)(this.picIcon)).BeginInit();
            this.SuspendLayout();
            // 
            // picIcon
            // 
            this.picIcon.BackColor = Color.Transparent;
            this.picIcon.Location = new Point(12, 12);
            this.picIcon.Name = "picIcon";
            this.picIcon.Size = new Size(32, 32);
            this.picIcon.TabIndex = 0;
            this.picIcon.TabStop = false;
            // 
            // lblMessage
            // 
            this.lblMessage.Anchor = ((AnchorStyles)(((AnchorStyles.Top | AnchorStyles.Left) | AnchorStyles.Right)));
            this.lblMessage.BackColor = Color.Transparent;
            this.lblMessage.Location = new Point(56, 12);
            this.lblMessage.Name = "lblMessage";
            this.lblMessage.Size = new Size(416, 48);
            this.lblMessage.TabIndex = 1;
            // 
            // txtDetails
            // 
            this.txtDetails.Anchor = ((AnchorStyles)((((AnchorStyles.Top | AnchorStyles.Bottom) | AnchorStyles.Left) | AnchorStyles.Right)));
            this.txtDetails.Location = new Point(12, 68);
            this.txtDetails.Multiline = true;
            this.txtDetails.Name = "txtDetails";
            this.txtDetails.ReadOnly = true;
            this.txtDetails.ScrollBars = ScrollBars.Both;
            this.txtDetails.Size = new Size(460, 180);
            this.txtDetails.TabIndex = 2;
            this.txtDetails.WordWrap = false;
            // 
            // btnOK
            // 
            this.btnOK.Anchor = ((AnchorStyles)((AnchorStyles.Bottom | AnchorStyles.Right)));
            this.btnOK.DialogResult = DialogResult.OK;
            this.btnOK.Location = new Point(397, 258);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new Size(75, 23);
            this.btnOK.TabIndex = 0;
            this.btnOK.Text = "OK";
            // 
            // ExceptionDialogForm
            // 
            this.AcceptButton = this.btnOK;
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.CancelButton = this.btnOK;
            this.ClientSize = new Size(484, 291);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.txtDetails);
            this.Controls.Add(this.lblMessage);
            this.Controls.Add(this.picIcon);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "ExceptionDialogForm";
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterScreen;
            this.Text = "Error";
            ((System.ComponentModel.ISupportInitialize)(this.picIcon)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
