/*
 * Fills its whole area with one centered label saying the tab's plug-in is not available, and does
 * nothing else.
 */
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace JALBERIO.Skin.Core
{
    /// <summary>
    /// Page shown in place of an external tab whose plug-in could not be loaded.
    /// </summary>
    public class PlaceholderControl : UserControl
    {
        private Label lblMessage;
        private IContainer components;

        /// <summary>
        /// All content is built by InitializeComponent; the message text is fixed there.
        /// </summary>
        public PlaceholderControl()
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
            this.lblMessage = new Label();
            this.SuspendLayout();
            // 
            // lblMessage
            // 
            this.lblMessage.Dock = DockStyle.Fill;
            this.lblMessage.Name = "lblMessage";
            this.lblMessage.TabIndex = 0;
            this.lblMessage.Text = "The plug-in for this tab is not available.";
            this.lblMessage.TextAlign = ContentAlignment.MiddleCenter;
            // 
            // PlaceholderControl
            // 
            this.Controls.Add(this.lblMessage);
            this.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.Name = "PlaceholderControl";
            this.Size = new Size(400, 250);
            this.ResumeLayout(false);
        }
    }
}
