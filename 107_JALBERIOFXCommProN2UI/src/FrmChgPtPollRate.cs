using System;
using System.Resources;
using System.Windows.Forms;

namespace JALBERIO.FXCommProN2.UI
{
    /// <summary>
    /// Poll rate of the selected watched points. The dialog shows seconds, as the points give it;
    /// PointPollRate is in milliseconds, as N2Client.SetWatchPollingRate takes it.
    /// </summary>
    public partial class FrmChgPtPollRate : Form
    {
        private ResourceManager _rsM;

        public FrmChgPtPollRate(ResourceManager rsM)
        {
            InitializeComponent();
            _rsM = rsM;
            Utils.SetFormTextFromResx(_rsM, this);
            Utils.SetFormControlTextFromResx(_rsM, this, this.lblPollRate);
            Utils.SetFormControlTextFromResx(_rsM, this, this.btOk);
            Utils.SetFormControlTextFromResx(_rsM, this, this.btCancel);
        }

        public FrmChgPtPollRate(ResourceManager rsM, double pollRate)
            : this(rsM)
        {
            decimal seconds = (decimal)pollRate;
            if (seconds >= this.nudPollRate.Minimum && seconds <= this.nudPollRate.Maximum)
                this.nudPollRate.Value = seconds;
        }

        public double PointPollRate
        {
            get { return (double)this.nudPollRate.Value * 1000; }
        }

        private void btOk_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.OK;
            this.Close();
        }
    }
}
