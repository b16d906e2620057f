/*
 * Edits a caller's Settings object in place. The constructor localizes the labels and buttons,
 * fills the timeout and unit lists, and _show copies the current settings into the controls,
 * clamped to each control's limits. Defaults loads the default values into the controls only. OK
 * checks the scan range and then writes every enabled field back into the same object. Cancel
 * leaves the object untouched, and timeout and retries are neither reset nor saved while they are
 * disabled.
 */
using System;
using System.Resources;
using System.Windows.Forms;
using JALBERIO.Common.UoM;
using JALBERIO.FXCommProN2.Client;

namespace JALBERIO.FXCommProN2.UI
{
    /// <summary>
    /// Edits the given settings: auto-scan range, network timeout and retries (only when the
    /// caller allows it), device and point poll rates in milliseconds, and the unit of measure.
    /// </summary>
    public partial class FrmSettings : Form
    {
        /// <summary>
        /// The array order fixes the combo item order: _show and btDefault map a value to its index
        /// here, and btOk casts SelectedItem back to NetworkTimeout.
        /// </summary>
        private static readonly NetworkTimeout[] TIMEOUTS = new NetworkTimeout[] {
            NetworkTimeout.Fast, NetworkTimeout.Medium, NetworkTimeout.Slow,
            NetworkTimeout.DirectConnection, NetworkTimeout.DialUp, NetworkTimeout.PassThrough };
        /// <summary>
        /// The indexes must match the order of the two strings added in the constructor: index 0 is
        /// SI and index 1 is US, and btOk maps SelectedIndex back through this array.
        /// </summary>
        private static readonly eMeasureSystem[] UNITS = new eMeasureSystem[] { eMeasureSystem.SI, eMeasureSystem.US };

        private ResourceManager _rsM;
        private Settings _settings;

        public FrmSettings(ResourceManager rsM, Settings settings, bool enableTimeoutAndRetriesEdit)
        {
            InitializeComponent();
            _rsM = rsM;
            _settings = settings;
            Utils.SetFormTextFromResx(_rsM, this);
            // Only direct children of the form are visited, and only labels and buttons; the
            // combos and numeric boxes get no resource text.
            foreach (Control control in this.Controls)
            {
                if (control is Label || control is Button)
                    Utils.SetFormControlTextFromResx(_rsM, this, control);
            }
            foreach (NetworkTimeout timeout in TIMEOUTS)
                this.cbTimeout.Items.Add(timeout);
            // The list holds the enum values themselves, and this handler makes each one display
            // as its underlying integer.
            this.cbTimeout.Format += new ListControlConvertEventHandler(cbTimeout_Format);
            this.cbUnitOfMeasure.Items.Add(Utils.GetFormConstFromResx(_rsM, this, "UNIT_SI"));
            this.cbUnitOfMeasure.Items.Add(Utils.GetFormConstFromResx(_rsM, this, "UNIT_US"));
            // When disabled, the two controls still show the current values, but btDefault and
            // btOk skip them, so Timeout and Retries stay as given.
            this.cbTimeout.Enabled = enableTimeoutAndRetriesEdit;
            this.nudRetries.Enabled = enableTimeoutAndRetriesEdit;
            _show();
        }

        private void cbTimeout_Format(object sender, ListControlConvertEventArgs e)
        {
            e.Value = ((int)e.ListItem).ToString();
        }

        /// <summary>
        /// Clamps a setting into the control's range, so the value assigned always lies within
        /// Minimum and Maximum; for example, a poll rate of 50 becomes 100 and 5000000 becomes
        /// 3600000.
        /// </summary>
        private static decimal _limit(NumericUpDown control, int value)
        {
            return Math.Max(control.Minimum, Math.Min(control.Maximum, value));
        }

        private void _show()
        {
            this.nudScanFrom.Value = _limit(this.nudScanFrom, _settings.AutoScanRangeFrom);
            this.nudScanTo.Value = _limit(this.nudScanTo, _settings.AutoScanRangeTo);
            this.cbTimeout.SelectedIndex = Math.Max(0, Array.IndexOf(TIMEOUTS, _settings.Timeout));
            this.nudRetries.Value = _limit(this.nudRetries, _settings.Retries);
            this.nudDevicePollRate.Value = _limit(this.nudDevicePollRate, _settings.DevicePollRate);
            this.nudPointPollRate.Value = _limit(this.nudPointPollRate, _settings.PointPollRate);
            this.cbUnitOfMeasure.SelectedIndex = Math.Max(0, Array.IndexOf(UNITS, _settings.UnitOfMeasure));
        }

        private void btDefault_Click(object sender, EventArgs e)
        {
            // Defaults come from a new Settings with ResetToDefault set, and only the controls are
            // filled, so _settings changes only if OK is pressed afterwards.
            Settings defaults = new Settings();
            defaults.ResetToDefault = true;
            this.nudScanFrom.Value = _limit(this.nudScanFrom, defaults.AutoScanRangeFrom);
            this.nudScanTo.Value = _limit(this.nudScanTo, defaults.AutoScanRangeTo);
            if (this.cbTimeout.Enabled)
            {
                this.cbTimeout.SelectedIndex = Math.Max(0, Array.IndexOf(TIMEOUTS, defaults.Timeout));
                this.nudRetries.Value = _limit(this.nudRetries, defaults.Retries);
            }
            this.nudDevicePollRate.Value = _limit(this.nudDevicePollRate, defaults.DevicePollRate);
            this.nudPointPollRate.Value = _limit(this.nudPointPollRate, defaults.PointPollRate);
            this.cbUnitOfMeasure.SelectedIndex = Math.Max(0, Array.IndexOf(UNITS, defaults.UnitOfMeasure));
        }

        private void btOk_Click(object sender, EventArgs e)
        {
            // Equal ends are accepted; From 200 To 100 shows WRONG_RANGE and writes nothing.
            if (this.nudScanFrom.Value > this.nudScanTo.Value)
            {
                MessageBox.Show(Utils.GetFormConstFromResx(_rsM, this, "WRONG_RANGE"),
                    Utils.GetTextFromKey(_rsM, "KEY_MSGBOX_ERROR"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                return;
            }
            // The writes go into the object passed to the constructor, so the caller sees the new
            // values without copying them back.
            _settings.AutoScanRangeFrom = (int)this.nudScanFrom.Value;
            _settings.AutoScanRangeTo = (int)this.nudScanTo.Value;
            if (this.cbTimeout.Enabled)
            {
                _settings.Timeout = (NetworkTimeout)this.cbTimeout.SelectedItem;
                _settings.Retries = (int)this.nudRetries.Value;
            }
            _settings.DevicePollRate = (int)this.nudDevicePollRate.Value;
            _settings.PointPollRate = (int)this.nudPointPollRate.Value;
            // The unit list is a DropDownList whose index _show has already set to 0 or 1, so this
            // index always stays within UNITS.
            _settings.UnitOfMeasure = UNITS[this.cbUnitOfMeasure.SelectedIndex];
            this.DialogResult = DialogResult.OK;
            this.Close();
        }
    }
}
