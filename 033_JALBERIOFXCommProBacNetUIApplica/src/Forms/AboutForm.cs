/*
 * Shows a fixed-size About dialog: once the designer layout is built, the constructor fills one
 * label with the application's product name and the other with the executing assembly's version.
 */
using System.Reflection;
using System.Windows.Forms;

using JALBERIO.FXCommProBacNet.UI.Application.Properties;

namespace JALBERIO.FXCommProBacNet.UI.Application.Forms
{
    /// <summary>
    /// Program name and version.
    /// </summary>
    public class AboutForm : Form
    {
        private PictureBox _picLogo;
        private Label _lblProduct;
        private Label _lblVersion;
        private Button _btnOK;

        public AboutForm()
        {
            InitializeComponent();
            AssemblyName name = Assembly.GetExecutingAssembly().GetName();
            _lblProduct.Text = System.Windows.Forms.Application.ProductName;
            _lblVersion.Text = "Version " + name.Version.ToString();
        }

        private void InitializeComponent()
        {
            this._picLogo = new System.Windows.Forms.PictureBox();
            this._lblProduct = new System.Windows.Forms.Label();
            this._lblVersion = new System.Windows.Forms.Label();
            this._btnOK = new System.Windows.Forms.Button();
            ((System.ComponentModel.ISupportInitialize)(this._picLogo)).BeginInit();
            this.SuspendLayout();
            // 
            // _picLogo
            // 
            this._picLogo.Image = Resources._01_Logo;
            this._picLogo.Location = new System.Drawing.Point(12, 12);
            this._picLogo.Name = "_picLogo";
            this._picLogo.Size = new System.Drawing.Size(210, 75);
            this._picLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this._picLogo.TabStop = false;
            // 
            // _lblProduct
            // 
            this._lblProduct.AutoSize = true;
            this._lblProduct.Location = new System.Drawing.Point(12, 100);
            this._lblProduct.Name = "_lblProduct";
            // 
            // _lblVersion
            // 
            this._lblVersion.AutoSize = true;
            this._lblVersion.Location = new System.Drawing.Point(12, 122);
            this._lblVersion.Name = "_lblVersion";
            // 
            // _btnOK
            // 
            this._btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
            this._btnOK.Location = new System.Drawing.Point(237, 150);
            this._btnOK.Name = "_btnOK";
            this._btnOK.Size = new System.Drawing.Size(75, 23);
            this._btnOK.TabIndex = 0;
            this._btnOK.Text = "OK";
            // 
            // AboutForm
            // 
            this.AcceptButton = this._btnOK;
            this.CancelButton = this._btnOK;
            this.ClientSize = new System.Drawing.Size(324, 185);
            this.Controls.Add(this._picLogo);
            this.Controls.Add(this._lblProduct);
            this.Controls.Add(this._lblVersion);
            this.Controls.Add(this._btnOK);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "AboutForm";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "About";
            ((System.ComponentModel.ISupportInitialize)(this._picLogo)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
