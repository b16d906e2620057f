/*
 * A dialog that offers the firmware families available for recovery, proposes the default kernel
 * file for the chosen family, and lets the user browse for a different file. On Start it checks
 * that the file exists. It then hands the family, file and N2 address to FrmMUIFwUpgrading in
 * recovery mode and adopts that dialog's result as its own.
 */
using System;
using System.IO;
using System.Resources;
using System.Windows.Forms;
using JALBERIO.FXCommProN2.Client;
using JALBERIO.FXCommProN2.Client.Firmware;
using JALBERIO.FXCommProN2.Server.Interfaces;
using JALBERIO.FXCommProN2.UI.RemoteDisplayConnection;

namespace JALBERIO.FXCommProN2.UI.FirmwareRecovery
{
    /// <summary>
    /// Firmware recovery of a device that no longer runs its firmware: the user names the family,
    /// the N2 address and the firmware file, and the download runs in recovery mode.
    /// </summary>
    public partial class FrmFwRecovery : Form
    {
        /// <summary>
        /// These three objects are only stored here to be passed on to the upgrade dialog.
        /// </summary>
        private ResourceManager _rsM;
        private IN2NetworkInterface _networkInterface;
        private IN2Client _client;

        public FrmFwRecovery(ResourceManager rsM, IN2NetworkInterface networkInterface, IN2Client client)
        {
            InitializeComponent();
            _rsM = rsM;
            _networkInterface = networkInterface;
            _client = client;
            Utils.SetFormTextFromResx(_rsM, this);
            Utils.SetFormControlTextFromResx(_rsM, this, this.lblDeviceType);
            Utils.SetFormControlTextFromResx(_rsM, this, this.lblAddress);
            Utils.SetFormControlTextFromResx(_rsM, this, this.lblFileFw);
            Utils.SetFormControlTextFromResx(_rsM, this, this.btStart);
            Utils.SetFormControlTextFromResx(_rsM, this, this.btCancel);
            // The unknown family and every family for which Utils.IsMui is true are left out. The
            // items stay enum values.
            foreach (eFwDeviceFamily family in Enum.GetValues(typeof(eFwDeviceFamily)))
            {
                if (family != eFwDeviceFamily.eFX_Family_Unknown && !Utils.IsMui(family))
                    this.cbDeviceType.Items.Add(family);
            }
            // The Format handler uses _rsM, which is set above. Selecting index 0 raises
            // SelectedIndexChanged, which fills in the default file. With no families, nothing is
            // selected and the file box stays empty.
            this.cbDeviceType.Format += new ListControlConvertEventHandler(cbDeviceType_Format);
            if (this.cbDeviceType.Items.Count > 0)
                this.cbDeviceType.SelectedIndex = 0;
        }

        private void cbDeviceType_Format(object sender, ListControlConvertEventArgs e)
        {
            // Only the displayed text changes. SelectedItem remains the enum value, so the casts
            // in the other handlers still work.
            e.Value = Utils.GetDeviceDescription(_rsM, (eFwDeviceFamily)e.ListItem);
        }

        private void cbDeviceType_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Picking a different family replaces any file the user browsed to earlier.
            this.txtFileFw.Text = FwUtils.FwKernelAllFile((eFwDeviceFamily)this.cbDeviceType.SelectedItem);
        }

        private void btBrowse_Click(object sender, EventArgs e)
        {
            OpenFileDialog dialog = new OpenFileDialog();
            dialog.Filter = "Firmware file (*.a37)|*.a37|All files (*.*)|*.*";
            if (dialog.ShowDialog(this) == DialogResult.OK)
                this.txtFileFw.Text = dialog.FileName;
        }

        private void btStart_Click(object sender, EventArgs e)
        {
            // Only the file's existence is checked. On failure the message is shown and this
            // dialog stays open.
            if (!File.Exists(this.txtFileFw.Text))
            {
                MessageBox.Show(Utils.GetFormConstFromResx(_rsM, this, "FILE_NOT_FOUND"),
                    Utils.GetTextFromKey(_rsM, "KEY_MSGBOX_ERROR"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                return;
            }
            // The address control is limited to 1 to 255, so the cast to byte always fits.
            FrmMUIFwUpgrading upgrading = new FrmMUIFwUpgrading(this.Icon, this.Text, _rsM, _networkInterface, _client,
                (eFwDeviceFamily)this.cbDeviceType.SelectedItem, this.txtFileFw.Text, (byte)this.nudAddress.Value,
                FrmMUIFwUpgrading.eFwUpgradingMode.FwRecoveryMode, true);
            upgrading.ShowDialog(this);
            // The upgrade dialog's result is passed on, so whoever opened this form sees how the
            // download ended.
            this.DialogResult = upgrading.DialogResult;
            this.Close();
        }
    }
}
