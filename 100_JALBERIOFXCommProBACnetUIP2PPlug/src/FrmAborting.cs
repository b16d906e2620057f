/*
 * Shows a modal wait box with no control box. The form subscribes to the service manager's
 * completion event when it is built and unsubscribes when it closes. The handler closes the form,
 * using BeginInvoke when the event is raised on a thread other than the form's.
 */
using System;
using System.Windows.Forms;

using JALBERIO.FXCommProBacNet.Engine.Services;

namespace JALBERIO.FXCommProBACnet.UI.P2PPlugin
{
    /// <summary>
    /// Waits, modal, until the service being aborted reports its completion.
    /// </summary>
    internal class FrmAborting : Form
    {
        private Label _lblAborting;
        private IServicesManager _manager;

        public FrmAborting(IServicesManager manager)
        {
            InitializeComponent();
            _manager = manager;
            _manager.ServiceCompletedEvent += new EventHandler<ServiceEventArgs>(_manager_ServiceCompletedEvent);
        }

        private void _manager_ServiceCompletedEvent(object sender, ServiceEventArgs e)
        {
            // BeginInvoke queues Close on the form's thread without blocking the thread that
            // raised the event.
            if (this.InvokeRequired)
                this.BeginInvoke(new MethodInvoker(this.Close));
            else
                this.Close();
        }

        protected override void OnFormClosed(FormClosedEventArgs e)
        {
            // A new delegate for the same instance method removes the one added in the
            // constructor. Without this step the manager would keep a reference to the closed form
            // and would call Close on it again.
            _manager.ServiceCompletedEvent -= new EventHandler<ServiceEventArgs>(_manager_ServiceCompletedEvent);
            base.OnFormClosed(e);
        }

        private void InitializeComponent()
        {
            this._lblAborting = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // _lblAborting
            // 
            this._lblAborting.Dock = System.Windows.Forms.DockStyle.Fill;
            this._lblAborting.Name = "_lblAborting";
            this._lblAborting.Text = "Aborting the current operation, please wait...";
            this._lblAborting.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // FrmAborting
            // 
            this.ClientSize = new System.Drawing.Size(300, 70);
            this.ControlBox = false;
            this.Controls.Add(this._lblAborting);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Name = "FrmAborting";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Aborting";
            this.ResumeLayout(false);
        }
    }
}
