/*
 * Runs the LON plug-in dialog: it keeps the controller and profiles it is given, exposes the
 * designer-built tab pages, and passes Ok, Apply, resource-file generation and documentation
 * requests to the controller. The dialog closes with OK only after the controller's ApplyChanges
 * returns true; Cancel and Exit close it with Cancel. In Fixed Map mode the constructor adds a
 * Conversion menu. Its item, once confirmed and applied, closes the dialog with OK and sets the
 * flag read through MustSwitchMode.
 */
using System;
using System.Windows.Forms;

using JALBERIO.FX.Profiles;
using JALBERIO.FX.Profiles.LON;
using JALBERIO.Common.Network;
using JALBERIO.Common.Network.LON;
using JALBERIO.Common;
using JALBERIO.Common.Utilities;

namespace JALBERIO.FX.UI.LON
{
    public partial class LONPlugInForm : Form, ISwitchableForm
    {
        /// <summary>
        /// LONPlugInForm constructor
        /// </summary>
        /// <param name="controller">BaseLONPlugInFormController</param>
        /// <param name="profile">LONProfile</param>
        /// <param name="connections">DBConnections</param>
        public LONPlugInForm(BaseLONPlugInFormController controller, LONProfile profile, DBConnections connections, NetworkProfile networkProfile)
        {
            _controller = controller;
            // The fields are assigned before InitializeComponent because the designer code builds
            // the points tab from _profile.Type; a null profile would throw there.
            _profile = profile;
            _connections = connections;
            _networkProfile = networkProfile;

            InitializeComponent();
            // Starting from Cancel means the result becomes OK only on the paths that set it after
            // a successful ApplyChanges.
            DialogResult = DialogResult.Cancel;
            // Turns the icon back on, overriding the designer setting, and loads it from the LON
            // resource.
            ShowIcon = true;
            Icon = JALBERIO.FX.UI.LON.Resource.LON;
            // Only Fixed Map mode gets the extra Conversion menu. Its Click handler is wired here,
            // not in the designer code, because the menu is created at run time.
            if (_profile.Type == eLONProfileType.FixedMap)
			{
                this.Text = "LON Protocol - (Fixed Map Mode)";

                ToolStripMenuItem fixedMapMenuItem = 
                    new ToolStripMenuItem();
                fixedMapMenuItem.Name = "FixedMapMenuItem";
                fixedMapMenuItem.Text = "Conversion";
                fixedMapMenuItem.Size = new System.Drawing.Size(37, 20);

                ToolStripMenuItem convertMenuItem = 
                    new ToolStripMenuItem();
                convertMenuItem.Name = "ConvertToFastMapMenuItem";
                convertMenuItem.Text = "Switch to Fast Map";
                convertMenuItem.Size = new System.Drawing.Size(37, 20);

                fixedMapMenuItem.DropDownItems.Add(convertMenuItem);
                menuMain.Items.Add(fixedMapMenuItem);

                convertMenuItem.Click += 
                    new System.EventHandler(
                        this.oConvertToFastMapMenuItem_Click);
            }
			else
			{
                this.Text = "LON Protocol - (Fast Map Mode)";
			}
        }

        public bool MustSwitchMode
        {
            get
            {
                return this.m_bSwitchMode;
            }
        }

        private void oConvertToFastMapMenuItem_Click(
            object sender, EventArgs e)
        {
            // Button2 makes Cancel the default choice, so pressing Enter does not start the
            // irreversible switch.
            System.Windows.Forms.DialogResult eMessageBoxResult =
                MessageBox.Show("Switching to Fast Map mode will not be" +
                " reversible. Continue?", "Warning", MessageBoxButtons.OKCancel,
                MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2);

            if (eMessageBoxResult == System.Windows.Forms.DialogResult.OK)
            {
                // If ApplyChanges returns false, the dialog stays open and the switch flag is not
                // set.
                if (_controller.ApplyChanges())
                {
                    this.m_bSwitchMode = true;
                    DialogResult = DialogResult.OK;
                    this.Close();
                }
            }
        }

        /// <summary>
        /// get 
        /// </summary>
        public TabPagePoints GetTabPagePoints()
        {
            // Exposes the designer-created page so code outside the form can fill and read it; the
            // other GetTabPage methods do the same for their pages.
            return tabPagePoints;
        }

        /// <summary>
        /// get tab pages for functional block information
        /// </summary>
        public TabPageFunctionalBlocks GetTabPageFunctionalBlocks()
        {
            return this.tabPageFunctionalBlocks;
        }

        /// <summary>
        /// Get the tab page corresponding to the program ID
        /// </summary>
        public TabPageProgramID GetTabPageProgramID()
        {
            return this.tabPageProgramID;
        }

        /// <summary>
        /// get
        /// </summary>
        public TabPageNetworkTuning GetTabPageNetworkTuning()
        {
            return this.tabPageNetworkTuning;
        }

        /// <summary>
        /// Save the configuration
        /// </summary>
        private void btnConfirm_Click(object sender, EventArgs e)
        {
            Boolean bOk = _controller.ApplyChanges();
            // Closes with OK only after a successful save; on failure the dialog stays open.
            if (bOk)
            {
                DialogResult = DialogResult.OK;
                this.Close();
            }
        }
        /// <summary>
        /// Closes the dialogwhen cancel is invoked
        /// </summary>
        private void btnCancel_Click(object sender, EventArgs e)
        {
            DialogResult = DialogResult.Cancel;
            this.Close();
        }
        /// <summary>
        /// Applies the changes to the corresponding form
        /// </summary>
        private void btnApply_Click(object sender, EventArgs e)
        {
            // Saves while keeping the dialog open; the success value of ApplyChanges is not used
            // here.
            _controller.ApplyChanges();
        }

        private void groupHeartBeatManagement_OnShowing(object sender, EventArgs e)
        {
            if (_profile != null)
            {
                ;
            }
        }

        /// <summary>
        /// Generate the corresponding XIF File
        /// </summary>
        private void generateXIFFileMenuItem_Click(object sender, EventArgs e)
        {
            _controller.GenerateXifFile();
        }

        /// <summary>
        /// Generate the corresponding documentation
        /// </summary>
        private void showDocumentationMenuItem_Click(object sender, EventArgs e)
        {
            _controller.ShowDocumentation();
        }

        /// <summary>
        /// Exit the corresponding form
        /// </summary>
        void ExitMenuItem_Click(object sender, EventArgs e)
        {
            // Gives the same result as the Cancel button.
            this.DialogResult = DialogResult.Cancel;
            this.Close();
        }

        private NetworkProfile _networkProfile;
        private LONProfile _profile;
        private DBConnections _connections;
        private BaseLONPlugInFormController _controller = null;
        /// <summary>
        /// Becomes true only in the Fast Map conversion handler, and only after ApplyChanges
        /// succeeds; read through MustSwitchMode.
        /// </summary>
        private bool m_bSwitchMode = false;
    }
}
