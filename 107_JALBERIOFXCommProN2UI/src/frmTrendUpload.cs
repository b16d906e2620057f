/*
 * Collects the options of a trend upload and turns them into one TrendUploadOptions per checked
 * device. The constructor lists only the selected devices that are IFxDevice, all checked, and
 * proposes the user's Personal folder. OK checks the input, then builds the list that TrendOptions
 * returns.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Resources;
using System.Windows.Forms;
using JALBERIO.FXCommProN2.Client;

namespace JALBERIO.FXCommProN2.UI
{
    /// <summary>
    /// Trend upload options: the selected FX devices to read, the folder of the .jtf files and
    /// whether the devices' trend buffers are cleared afterwards.
    /// </summary>
    public partial class frmTrendUpload : Form
    {
        private ResourceManager _rsM;
        private List<TrendUploadOptions> _trendOptions;

        public frmTrendUpload(ref IN2Client client, ResourceManager rsM, List<IN2Device> selectedDevices)
        {
            InitializeComponent();
            _rsM = rsM;
            Utils.SetFormTextFromResx(_rsM, this);
            Utils.SetFormControlTextFromResx(_rsM, this, this.lblFolder);
            Utils.SetFormControlTextFromResx(_rsM, this, this.chkClearBuffer);
            Utils.SetFormControlTextFromResx(_rsM, this, this.btOk);
            Utils.SetFormControlTextFromResx(_rsM, this, this.btCancel);
            this.clbDevices.DisplayMember = "Name";
            foreach (IN2Device device in selectedDevices)
            {
                // Other device kinds are left out, so the list can be empty even when devices were
                // selected.
                if (device is IFxDevice)
                    this.clbDevices.Items.Add(device, true);
            }
            // Browse starts from this folder, and OK checks whether it still exists.
            this.txtFolder.Text = Environment.GetFolderPath(Environment.SpecialFolder.Personal);
        }

        /// <summary>
        /// Stays null unless OK passed its check, so callers read it only after a DialogResult.OK.
        /// </summary>
        public List<TrendUploadOptions> TrendOptions
        {
            get { return _trendOptions; }
        }

        private void btBrowse_Click(object sender, EventArgs e)
        {
            FolderBrowserDialog dialog = new FolderBrowserDialog();
            dialog.SelectedPath = this.txtFolder.Text;
            if (dialog.ShowDialog(this) == DialogResult.OK)
                this.txtFolder.Text = dialog.SelectedPath;
        }

        private void btOk_Click(object sender, EventArgs e)
        {
            // A missing folder or no checked device shows one error and keeps the dialog open,
            // with no options built.
            if (!Directory.Exists(this.txtFolder.Text) || this.clbDevices.CheckedItems.Count == 0)
            {
                MessageBox.Show(Utils.GetFormConstFromResx(_rsM, this, "NOTHING_TO_UPLOAD"),
                    Utils.GetTextFromKey(_rsM, "KEY_MSGBOX_ERROR"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                return;
            }
            // Read once, so every device's options carry the same time.
            DateTime now = DateTime.Now;
            _trendOptions = new List<TrendUploadOptions>();
            foreach (IN2Device device in this.clbDevices.CheckedItems)
                _trendOptions.Add(new TrendUploadOptions((IFxDevice)device, this.chkClearBuffer.Checked, this.txtFolder.Text, now));
            this.DialogResult = DialogResult.OK;
            this.Close();
        }
    }
}
