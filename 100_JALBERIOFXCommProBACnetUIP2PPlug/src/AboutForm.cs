/*
 * Shows a fixed About dialog with the running assembly's name and version, filled in after the
 * controls are built; its one button closes it with OK on click, Enter or Escape.
 */
using System.Reflection;
using System.Windows.Forms;

namespace JALBERIO.FXCommProBACnet.UI.P2PPlugin
{
    /// <summary>
    /// Name and version of the plug-in.
    /// </summary>
    internal class AboutForm : Form
    {
        private Label _lblProduct;
        private Label _lblVersion;
        private Button _btnOK;

        public AboutForm()
        {
            InitializeComponent();
            // The executing assembly is the one holding this form, so the labels show this
            // plug-in's name and version rather than the host program's.
            AssemblyName name = Assembly.GetExecutingAssembly().GetName();
            _lblProduct.Text = name.Name;
            _lblVersion.Text = "Version " + name.Version.ToString();
        }

        private void InitializeComponent()
        {
            this._lblProduct = new System.Windows.Forms.Label();
            this._lblVersion = new System.Windows.Forms.Label();
            this._btnOK = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // _lblProduct
            // 
            this._lblProduct.AutoSize = true;
            this._lblProduct.Location = new System.Drawing.Point(12, 15);
            this._lblProduct.Name = "_lblProduct";
            // 
            // _lblVersion
            // 
            this._lblVersion.AutoSize = true;
            this._lblVersion.Location = new System.Drawing.Point(12, 40);
            this._lblVersion.Name = "_lblVersion";
            // 
            // _btnOK
            // 
            this._btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
            this._btnOK.Location = new System.Drawing.Point(237, 70);
            this._btnOK.Name = "_btnOK";
            this._btnOK.Size = new System.Drawing.Size(75, 23);
            this._btnOK.TabIndex = 0;
            this._btnOK.Text = "OK";
            // 
            // AboutForm
            // 
            this.AcceptButton = this._btnOK;
            this.CancelButton = this._btnOK;
            this.ClientSize = new System.Drawing.Size(324, 105);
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
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
