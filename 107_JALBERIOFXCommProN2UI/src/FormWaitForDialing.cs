/*
 * A waiting dialog for dialing: the constructor fills the localized texts and disables the close
 * button, then a caller on another thread either calls CloseDialog to end the dialog with OK, or
 * calls SetDialFail to stop the progress bar, show the message and let the user close it with
 * Cancel. Both public methods re-run themselves on the UI thread through Invoke, so they can be
 * called from the connection thread.
 */
using System;
using System.Resources;
using System.Windows.Forms;
using JALBERIO.FXCommProN2.Server.Interfaces;

namespace JALBERIO.FXCommProN2.UI
{
    /// <summary>
    /// Shown while the modem dials on the connection thread; the thread closes it when connected,
    /// or shows the failure in it.
    /// </summary>
    public partial class FormWaitForDialing : Form
    {
        private delegate void SetDialFailCallback(string message);

        private ResourceManager _rsM;

        public FormWaitForDialing(ResourceManager rsM, IN2NetworkInterface networkInterface, string telNumber)
        {
            InitializeComponent();
            _rsM = rsM;
            Utils.SetFormTextFromResx(_rsM, this);
            // Shows "name - number", or only the number when no network interface is given.
            this.lblNumber.Text = (networkInterface != null ? networkInterface.Name + " - " : "") + telNumber;
            this.lblStatus.Text = Utils.GetFormConstFromResx(_rsM, this, "DIALING");
            Utils.SetFormControlTextFromResx(_rsM, this, this.btClose);
            // The designer sets ControlBox to false, so the dialog cannot be closed by the user
            // until SetDialFail enables this button.
            this.btClose.Enabled = false;
        }

        public void CloseDialog()
        {
            if (this.InvokeRequired)
            {
                // Invoke is synchronous, so the calling thread waits here until the dialog has
                // closed.
                this.Invoke(new MethodInvoker(CloseDialog));
                return;
            }
            this.DialogResult = DialogResult.OK;
            this.Close();
        }

        public void SetDialFail(string message)
        {
            if (this.InvokeRequired)
            {
                this.Invoke(new SetDialFailCallback(SetDialFail), message);
                return;
            }
            // Switching from Marquee to Blocks with value 0 stops the animation and leaves an
            // empty bar as the failure sign.
            this.progressBar.Style = ProgressBarStyle.Blocks;
            this.progressBar.Value = 0;
            this.lblStatus.Text = message;
            this.btClose.Enabled = true;
        }

        private void btClose_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.Cancel;
            this.Close();
        }
    }
}
