/*
 * When shown, the form subscribes to the service's completion event and starts the upload. The
 * progress callback and the completion event can arrive on other threads, so both are posted to
 * the UI thread with BeginInvoke. _running controls both closing and what the single button does:
 * while the upload runs, the button asks whether to abort; once it has stopped, the button closes
 * the form. The title-bar control box is turned off, so the button is the way to close the form.
 */
using System;
using System.Windows.Forms;

using JALBERIO.FXCommProBacNet.Engine;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using JALBERIO.FXCommProBacNet.Engine.Services;

namespace JALBERIO.FXCommProBacNet.UI.Application.FXServices
{
    /// <summary>
    /// Uploads the application of one controller to a file, showing the progress; Abort stops the
    /// service, and the form stays open with the result until closed.
    /// </summary>
    public class frmUploadProgress : Form
    {
        private delegate void ProgressCallback(ServiceProgressEventArgs e);
        private delegate void CompletedCallback(ServiceEventArgs e);

        private IServicesManager _serviceManager;
        private IController _controller;
        private string _filePath;
        private BACnetResourcesManager _rsM;
        /// <summary>
        /// True from a successful start until _showResult handles the completion.
        /// </summary>
        private bool _running;

        private Label _lblController;
        private ProgressBar _progressBar;
        private Label _lblStatus;
        private Button _btnAbort;

        public frmUploadProgress(IEngineManager engineManager, IController controller, string filePath)
        {
            InitializeComponent();
            _serviceManager = engineManager.ServicesManager;
            _controller = controller;
            _filePath = filePath;
            _rsM = BACnetResourcesManager.Instance();

            this.Text = _rsM.GetTextFromKey(eLocalization.KEY_UPLOAD) + " : " + System.IO.Path.GetFileName(filePath);
            _lblController.Text = controller.Name + " (" + controller.MacAddress.ToString() + ")";
            _btnAbort.Text = _rsM.GetTextFromKey(eLocalization.KEY_ABORT);
        }

        protected override void OnShown(EventArgs e)
        {
            base.OnShown(e);
            // The handler is attached before the upload starts, so a completion raised right after
            // the start is not missed.
            _serviceManager.ServiceCompletedEvent += _serviceCompletedEvent;
            // A false result means the upload did not start; the handler is removed again, and the
            // button turns into OK, which closes the form because _running stays false.
            _running = _serviceManager.UploadApplication(_controller, _filePath, _operationServiceProgressCallBack);
            if (!_running)
            {
                _serviceManager.ServiceCompletedEvent -= _serviceCompletedEvent;
                _lblStatus.Text = _rsM.GetTextFromKey(eLocalization.KEY_ERROR);
                _btnAbort.Text = _rsM.GetTextFromKey(eLocalization.KEY_OK);
            }
        }

        protected override void OnFormClosing(FormClosingEventArgs e)
        {
            // Closing while the upload runs is refused; Abort stops it first.
            if (_running)
                e.Cancel = true;
            base.OnFormClosing(e);
        }

        protected override void OnFormClosed(FormClosedEventArgs e)
        {
            // Detaching here ensures the manager's event keeps no handler of a closed form,
            // including when the upload never completed.
            _serviceManager.ServiceCompletedEvent -= _serviceCompletedEvent;
            base.OnFormClosed(e);
        }

        private void _operationServiceProgressCallBack(ServiceProgressEventArgs e)
        {
            if (this.InvokeRequired)
            {
                // BeginInvoke posts the call to the UI thread without blocking the service thread
                // that reported the progress.
                this.BeginInvoke(new ProgressCallback(_operationServiceProgressCallBack), new object[] { e });
                return;
            }
            // The value is clamped because the bar's Value setter throws outside its range; with
            // the default range of 0 to 100, a reported 120 is shown as 100.
            _progressBar.Value = Math.Max(_progressBar.Minimum, Math.Min(_progressBar.Maximum, e.ProgressValue));
        }

        private void _serviceCompletedEvent(object sender, ServiceEventArgs e)
        {
            if (this.InvokeRequired)
            {
                // On the UI thread, the completion goes straight to _showResult.
                this.BeginInvoke(new CompletedCallback(_showResult), new object[] { e });
                return;
            }
            _showResult(e);
        }

        private void _showResult(ServiceEventArgs e)
        {
            // Clearing the flag first lets OnFormClosing allow the close and turns the button into
            // a close button.
            _running = false;
            _serviceManager.ServiceCompletedEvent -= _serviceCompletedEvent;
            if (e.OperationStatus == OperationStatus.eSuccess)
            {
                // On success the bar is filled, whatever the last reported progress was.
                _progressBar.Value = _progressBar.Maximum;
                _lblStatus.Text = _rsM.GetTextFromKey(eLocalization.KEY_UPLOAD) + ": OK";
            }
            else if (e.OperationStatus == OperationStatus.eAbort)
            {
                _lblStatus.Text = _rsM.GetTextFromKey(eLocalization.KEY_ABORTED);
            }
            else
            {
                _lblStatus.Text = _rsM.GetTextFromKey(eLocalization.KEY_ERROR);
            }
            _btnAbort.Text = _rsM.GetTextFromKey(eLocalization.KEY_OK);
            // The button is enabled again because an abort request disabled it.
            _btnAbort.Enabled = true;
        }

        private void _btnAbort_Click(object sender, EventArgs e)
        {
            if (_running)
            {
                if (MessageBox.Show(this, _rsM.GetTextFromKey(eLocalization.KEY_UPLOAD_ABORT_QUESTION), _rsM.GetTextFromKey(eLocalization.KEY_ABORT_QUESTION),
                                    MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
                {
                    // The button stays disabled until the completion event arrives, so the abort
                    // cannot be requested twice.
                    _btnAbort.Enabled = false;
                    _serviceManager.AbortCurrentService();
                }
            }
            else
            {
                // Close goes through OnFormClosing, which lets it proceed because _running is
                // false.
                this.Close();
            }
        }

        private void InitializeComponent()
        {
            this._lblController = new System.Windows.Forms.Label();
            this._progressBar = new System.Windows.Forms.ProgressBar();
            this._lblStatus = new System.Windows.Forms.Label();
            this._btnAbort = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // _lblController
            // 
            this._lblController.AutoSize = true;
            this._lblController.Location = new System.Drawing.Point(12, 12);
            this._lblController.Name = "_lblController";
            // 
            // _progressBar
            // 
            this._progressBar.Location = new System.Drawing.Point(12, 36);
            this._progressBar.Name = "_progressBar";
            this._progressBar.Size = new System.Drawing.Size(400, 20);
            this._progressBar.TabIndex = 1;
            // 
            // _lblStatus
            // 
            this._lblStatus.AutoSize = true;
            this._lblStatus.Location = new System.Drawing.Point(12, 66);
            this._lblStatus.Name = "_lblStatus";
            // 
            // _btnAbort
            // 
            this._btnAbort.Location = new System.Drawing.Point(337, 88);
            this._btnAbort.Name = "_btnAbort";
            this._btnAbort.Size = new System.Drawing.Size(75, 23);
            this._btnAbort.TabIndex = 0;
            this._btnAbort.Click += new System.EventHandler(this._btnAbort_Click);
            // 
            // frmUploadProgress
            // 
            this.ClientSize = new System.Drawing.Size(424, 123);
            this.ControlBox = false;
            this.Controls.Add(this._lblController);
            this.Controls.Add(this._progressBar);
            this.Controls.Add(this._lblStatus);
            this.Controls.Add(this._btnAbort);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Name = "frmUploadProgress";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
