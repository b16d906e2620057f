/*
 * Runs a list of uploads one at a time and shows each one's row and the overall progress. Either
 * public constructor builds the job list, one for device files and one for trend buffers, through
 * a shared private constructor that sets up texts. Load adds the rows, subscribes to the client's
 * result event and starts the first job. Each job ends either through a matching result event or
 * at once when the client does not queue it. _end then marks and logs it and _startNext moves on.
 * After the last job the handler is removed and Close becomes usable; until then, user closing is
 * refused.
 */
using System;
using System.Collections.Generic;
using System.Resources;
using System.Windows.Forms;
using JALBERIO.FXCommProN2.Client;

namespace JALBERIO.FXCommProN2.UI
{
    /// <summary>
    /// Runs uploads one after the other through the client's queue (device files or trend
    /// buffers), shows each one's state and logs its result. It can be closed once the last
    /// upload has ended.
    /// </summary>
    public partial class frmUploadProgress : Form
    {
        /// <summary>
        /// A job with Trend set is a trend upload; FileType is used only by file jobs. Item is its
        /// list row, created in Load.
        /// </summary>
        private class UploadJob
        {
            public IN2Device Device;
            public eJalberioFileTypeID FileType;
            public string FileName;
            public TrendUploadOptions Trend;
            public ListViewItem Item;
        }

        private IN2Client _client;
        private ResourceManager _rsM;
        private LogThisMessageCallback _log;
        private List<UploadJob> _jobs = new List<UploadJob>();
        /// <summary>
        /// Index of the running job: -1 before Load, equal to _jobs.Count once every job has ended.
        /// </summary>
        private int _current = -1;

        public frmUploadProgress(ref IN2Client client, ResourceManager rsM, LogThisMessageCallback log,
            List<IN2Device> devices, List<KeyValuePair<eJalberioFileTypeID, string>> files)
            : this(ref client, rsM, log)
        {
            // Jobs are ordered device by device, e.g. 2 devices and 3 files give 6 jobs, each
            // device's 3 files in a row.
            foreach (IN2Device device in devices)
            {
                foreach (KeyValuePair<eJalberioFileTypeID, string> file in files)
                {
                    UploadJob job = new UploadJob();
                    job.Device = device;
                    job.FileType = file.Key;
                    job.FileName = file.Value;
                    _jobs.Add(job);
                }
            }
        }

        public frmUploadProgress(ref IN2Client client, ResourceManager rsM, LogThisMessageCallback log, List<TrendUploadOptions> trends)
            : this(ref client, rsM, log)
        {
            // One job per trend, named by the options' file name and keeping the options for the
            // upload call.
            foreach (TrendUploadOptions trend in trends)
            {
                UploadJob job = new UploadJob();
                job.Device = (IN2Device)trend.Device;
                job.FileName = trend.FileName;
                job.Trend = trend;
                _jobs.Add(job);
            }
        }

        private frmUploadProgress(ref IN2Client client, ResourceManager rsM, LogThisMessageCallback log)
        {
            InitializeComponent();
            _client = client;
            _rsM = rsM;
            _log = log;
            Utils.SetFormTextFromResx(_rsM, this);
            Utils.SetFormControlTextFromResx(_rsM, this, this.btClose);
            this.colDevice.Text = Utils.GetFormConstFromResx(_rsM, this, "DEVICE");
            this.colFile.Text = Utils.GetFormConstFromResx(_rsM, this, "FILE");
            this.colState.Text = Utils.GetFormConstFromResx(_rsM, this, "STATE");
        }

        private void frmUploadProgress_Load(object sender, EventArgs e)
        {
            foreach (UploadJob job in _jobs)
            {
                job.Item = new ListViewItem(new string[] { job.Device.Name, job.FileName, Utils.GetFormConstFromResx(_rsM, this, "WAITING") });
                this.lvUploads.Items.Add(job.Item);
            }
            // With no jobs the maximum is 1, and _startNext finishes at once with the bar left at
            // 0.
            this.progressBar.Maximum = Math.Max(_jobs.Count, 1);
            // Subscribed before the first job is queued so that job's result event is received.
            _client.OperationResultEvent += new OperationResultHandler(_client_OperationResultEvent);
            this.btClose.Enabled = false;
            _startNext();
        }

        private void _startNext()
        {
            _current++;
            // With 3 jobs the bar shows 1 of 3 after the first job ends and is full when _current
            // reaches 3.
            this.progressBar.Value = Math.Min(_current, this.progressBar.Maximum);
            if (_current >= _jobs.Count)
            {
                _client.OperationResultEvent -= new OperationResultHandler(_client_OperationResultEvent);
                this.btClose.Enabled = true;
                return;
            }
            UploadJob job = _jobs[_current];
            job.Item.SubItems[2].Text = Utils.GetFormConstFromResx(_rsM, this, "UPLOADING");
            // Trend jobs pass the clear-buffer choice to TrendUpload; file jobs pass their file
            // type to UploadFile.
            bool queued = job.Trend != null
                ? _client.TrendUpload(job.Trend.Device, job.FileName, job.Trend.ClearBufferEnabled)
                : _client.UploadFile(job.Device, job.FileType, job.FileName);
            // A job the client did not queue gets no result event, so it is marked failed here and
            // the next one starts.
            if (!queued)
                _end(job, false);
        }

        private void _client_OperationResultEvent(object sender, WorkerEventArgs wea)
        {
            if (_current < 0 || _current >= _jobs.Count)
                return;
            UploadJob job = _jobs[_current];
            // Only the procedure type of the running job ends it; events of any other procedure
            // are ignored.
            ProcedureType expected = job.Trend != null ? ProcedureType.TrendUpload : ProcedureType.ApplicationUpload;
            if (wea.ProcedureType != expected)
                return;
            _end(job, wea.Result == ProcedureResult.Success);
        }

        private void _end(UploadJob job, bool success)
        {
            // Marks the row as done or failed, logs "device file state" when a log callback was
            // given, then starts the next job.
            string state = Utils.GetFormConstFromResx(_rsM, this, success ? "DONE" : "FAILED");
            job.Item.SubItems[2].Text = state;
            if (_log != null)
                _log(job.Device.Name + " " + job.FileName + " " + state);
            _startNext();
        }

        private void btClose_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.OK;
            this.Close();
        }

        private void frmUploadProgress_FormClosing(object sender, FormClosingEventArgs e)
        {
            // Only user closing is refused, and only while Close is disabled, i.e. before
            // _startNext reached the end of the list.
            if (_current < _jobs.Count && e.CloseReason == CloseReason.UserClosing && !this.btClose.Enabled)
                e.Cancel = true;
        }
    }
}
