/*
 * A scan dialog that asks for either one address or an address range. The constructor localizes
 * the texts, seeds the range boxes from the given range and syncs the enabled states. After an OK
 * result the caller reads IsSingleAddress, then either SingleAddress or StartAddress and
 * StopAddress. OK rejects a range whose start is above its stop.
 */
using System;
using System.Resources;
using System.Windows.Forms;

namespace JALBERIO.FXCommProN2.UI
{
    /// <summary>
    /// Scan dialog: one N2 address, or a range that starts from the auto-scan range of the settings.
    /// </summary>
    public partial class FrmScan : Form
    {
        private ResourceManager _rsM;

        public FrmScan(ResourceManager rsM, int rangeFrom, int rangeTo)
        {
            InitializeComponent();
            _rsM = rsM;
            Utils.SetFormTextFromResx(_rsM, this);
            Utils.SetFormControlTextFromResx(_rsM, this, this.rbSingle);
            Utils.SetFormControlTextFromResx(_rsM, this, this.rbRange);
            Utils.SetFormControlTextFromResx(_rsM, this, this.lblFrom);
            Utils.SetFormControlTextFromResx(_rsM, this, this.lblTo);
            Utils.SetFormControlTextFromResx(_rsM, this, this.btOk);
            Utils.SetFormControlTextFromResx(_rsM, this, this.btCancel);
            // A range end outside the box limits of 1 to 255 is ignored, so the box keeps its
            // designer value; for example, rangeFrom 0 leaves nudFrom unchanged.
            if (rangeFrom >= this.nudFrom.Minimum && rangeFrom <= this.nudFrom.Maximum)
                this.nudFrom.Value = rangeFrom;
            if (rangeTo >= this.nudTo.Minimum && rangeTo <= this.nudTo.Maximum)
                this.nudTo.Value = rangeTo;
            // Applies the enabled states once from the current radio buttons, without depending on
            // whether CheckedChanged fired during InitializeComponent.
            rb_CheckedChanged(this, EventArgs.Empty);
        }

        public bool IsSingleAddress
        {
            get { return this.rbSingle.Checked; }
            // Both buttons are set because unchecking rbSingle does not check rbRange by itself,
            // and exactly one mode must stay checked.
            set { this.rbSingle.Checked = value; this.rbRange.Checked = !value; }
        }

        public int SingleAddress
        {
            get { return (int)this.nudSingle.Value; }
            set { this.nudSingle.Value = value; }
        }

        public int StartAddress
        {
            get { return (int)this.nudFrom.Value; }
            set { this.nudFrom.Value = value; }
        }

        public int StopAddress
        {
            get { return (int)this.nudTo.Value; }
            set { this.nudTo.Value = value; }
        }

        private void rb_CheckedChanged(object sender, EventArgs e)
        {
            this.nudSingle.Enabled = this.rbSingle.Checked;
            this.nudFrom.Enabled = this.rbRange.Checked;
            this.nudTo.Enabled = this.rbRange.Checked;
        }

        private void btOk_Click(object sender, EventArgs e)
        {
            // Only range mode is checked, and equal ends count as a valid one-address range; From
            // 10 To 5 shows WRONG_RANGE and keeps the dialog open.
            if (!this.IsSingleAddress && this.StartAddress > this.StopAddress)
            {
                MessageBox.Show(Utils.GetFormConstFromResx(_rsM, this, "WRONG_RANGE"),
                    Utils.GetTextFromKey(_rsM, "KEY_MSGBOX_ERROR"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                return;
            }
            this.DialogResult = DialogResult.OK;
            this.Close();
        }
    }
}
