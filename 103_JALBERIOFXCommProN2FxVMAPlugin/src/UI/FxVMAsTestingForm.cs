/*
 * Shows the progress of a device test run by the wizard manager and ends as one wizard page
 * result. On Load it subscribes to the manager's events, then adds timestamped lines to a
 * read-only history box, moves the progress bar and counts down an estimated time to complete.
 * Manager events may arrive off the UI thread, so the history, progress bar, end-of-test and
 * time-recalculation paths re-enter through Invoke. Back, Next and Cancel close the form and leave
 * a PageResult that the caller reads through WizardPageResult.
 */
using System;
using System.Windows.Forms;
using System.Resources;
using System.Threading;

using JALBERIO.FXCommProN2.FxVMAPlugin;
using JALBERIO.CommPro;
using JALBERIO.FXCommProN2.Client;
using JALBERIO.FxCommProN2.FxVMAPlugin.ObjectModel;

namespace JALBERIO.FxCommProN2.FxVMAPlugin.UI {
    public partial class FxVMAsTestingForm : Form {
        /// <summary>
        /// Win32 edit-control message that scrolls the text vertically by lParam lines;
        /// AddHistoryMessage sends it.
        /// </summary>
        private const int EM_LINESCROLL = 0x00B6;

        #region Private Members

        private ResourceManager _rsm;
        private FxVMAWizardManager _wizardManager;
        /// <summary>
        /// Set to eCancel by the full constructor, so any close that does not go through OnNext or
        /// OnBack reports a cancel.
        /// </summary>
        protected PageResult _wizardPageResult;

        //** Time in seconds
        private int _totalTime = 0;
        /// <summary>
        /// Whole seconds taken off _totalTime for each completed step.
        /// </summary>
        private int _stepTime = 0;
        /// <summary>
        /// Count of step changes seen here, compared with the event's CurrentStep to size each
        /// decrease.
        /// </summary>
        private int _currentStep = 1;
        /// <summary>
        /// True from Load until the test ends or is stopped; OnCancel uses it to choose between
        /// stopping the test and closing the form.
        /// </summary>
        private bool _isTesting;
        #endregion

        #region Constructor

        /// <summary>
        /// Only builds the controls: _rsm and _wizardManager stay null, and Load and the resource
        /// lookups use both.
        /// </summary>
        public FxVMAsTestingForm() {
            InitializeComponent();
        }

        public FxVMAsTestingForm(FxVMAWizardManager p, ResourceManager rsm) {
            InitializeComponent();

            //- Register resource manager 
            this._rsm = rsm;

            //- Register the wizrd manager
            this._wizardManager = p;
            // Only Cancel is usable while the test runs; Next is enabled by _testEndEvent.
            _wizardPageResult = PageResult.eCancel;

            _btnGo.Enabled = false;
            _btnCancel.Enabled = true;
            _btnBack.Enabled = false;

            // Runs after _rsm is assigned because every text it sets is read from that resource
            // manager.
            _initializeControls();
        }
        #endregion

        #region Form Event Handlers

        private void FxVMAsTestingForm_Load(object sender, EventArgs e) {
            //** progress bar
            this.pBar.Value = 0;
            _isTesting = true;

            //- webTest callback
            _wizardManager.TestStartEvent += new EventHandler<EventArgs>(_testStartEvent);
            _wizardManager.TestEndEvent += new EventHandler<EventArgs>(_testEndEvent);
            _wizardManager.StopTestEvent += new EventHandler<EventArgs>(_stopTestEvent);
            _wizardManager.TestProgressBarUpdateEvent += new ProgressBarHandler(_testProgressBarUpdateEvent);
            _wizardManager.TestProgressEvent += new EventHandler<TestProgressEventArgs>(_testProgressEvent);
            _wizardManager.ProgressMessageEvent += new EventHandler<ProgressMessageEventArgs>(_progressMessageEvent);

            // Total adds a 20% margin to the manager's estimate, e.g. 100 s becomes 100 + 20 = 120
            // s.
            _totalTime = (int)_wizardManager.EstimatedTestTime + ((int)(_wizardManager.EstimatedTestTime * 0.2));
            // Per-step share truncated to whole seconds, e.g. 100 s over 8 steps gives 12.
            _stepTime = ((int)(_wizardManager.EstimatedTestTime / _wizardManager.NumOfSteps));

            // This text stays until _testStartEvent writes the first countdown.
            _lbETC.Text = FxVMAUtils.GetFormConstFromResx(_rsm, this, "WRITINGPARAMETERS");
            
            this.Cursor = Cursors.WaitCursor;
        }

        /// <summary>
        /// Removing a new delegate instance works because delegates match on target and method;
        /// after this, those manager events no longer reach the closed form.
        /// </summary>
        private void FxVMAsTestingForm_FormClosed(object sender, FormClosedEventArgs e) {
            _wizardManager.StopTestEvent -= new EventHandler<EventArgs>(_stopTestEvent);
            _wizardManager.TestProgressBarUpdateEvent -= new ProgressBarHandler(_testProgressBarUpdateEvent);
            _wizardManager.TestProgressEvent -= new EventHandler<TestProgressEventArgs>(_testProgressEvent);
            _wizardManager.TestEndEvent -= new EventHandler<EventArgs>(_testEndEvent);
            _wizardManager.ProgressMessageEvent -= new EventHandler<ProgressMessageEventArgs>(_progressMessageEvent);        
        }

        private void _btnGo_Click(object sender, EventArgs e) {
            OnNext();
        }

        private void _btnMainBack_Click(object sender, EventArgs e) {
            OnBack();
        }

        private void _btnCancel_Click(object sender, EventArgs e) {
            OnCancel();
        }
        #endregion

        #region Private Methods

        [System.Runtime.InteropServices.DllImport("user32.dll")]
        private static extern int SetScrollPos(IntPtr hWnd, int nBar, int nPos, bool bRedraw);

        [System.Runtime.InteropServices.DllImport("user32.dll")]
        private static extern int SendMessage(IntPtr hWnd, int wMsg, int wParam, int lParam);
        #endregion

        #region WebTest Events

        /// <summary>
        /// Shows the full estimate, margin included, when the test starts.
        /// </summary>
        private void _testStartEvent(object sender, EventArgs e) {
            _time(_totalTime);
        }


        private void _testEndEvent(object sender, EventArgs e) {
            // Re-enters itself on the UI thread, since it touches controls, the cursor and a
            // message box.
            if (this.InvokeRequired) {
                this.Invoke(new EventHandler<EventArgs>(_testEndEvent), new object[] { sender, e });
                return;
            }

            _isTesting = false;
            string message = string.Empty;
            string message2 = string.Empty;
            string sTitle = string.Empty;
            bool bRet = false;

            message = FxVMAUtils.GetFormConstFromResx(_rsm, this, "MESSEND");
            message2 = FxVMAUtils.GetFormConstFromResx(_rsm, this, "TESTCOMPLETED");
            sTitle = FxVMAUtils.GetFormConstFromResx(_rsm, this, "MESSTITLE");

            AddHistoryMessage(message);

            #region Set Final Test Status
                        
            // SetProgressBarValue writes 1 instead of 100 if the bar is still at 0.
            SetProgressBarValue(pBar, 100);          
            // Zero seconds shows the seconds form of the label with 0.
            _time(0);

            this.Cursor = Cursors.Default;

            // Modal box, so Next can be enabled only after the user dismisses it.
            MessageBox.Show(message2, sTitle);
            // Only devices marked for testing count, and one that was online during the test
            // is enough to enable Next.
            foreach (IFxVMADeviceData data in _wizardManager.IFxVMADeviceDatas()) {
                if (data.ToBeTested) {
                    if (data.NetStatusDuringTest == NetworkStatus.Online) {
                        bRet = true;
                        break;
                    }
                }
            }

            // With no tested device online, Next stays disabled and Cancel, which now offers to
            // close, is the only way out.
            if (bRet == true) {
                    _btnGo.Enabled = true;
            }
            
            #endregion                     
        }


        /// <summary>
        /// Runs after a stop request; the form closes with a cancel result.
        /// </summary>
        private void _stopTestEvent(object sender, EventArgs e) {
            _isTesting = false;
            _wizardPageResult = PageResult.eCancel;
            this.Cursor = Cursors.Default;
            this.Close();
        }


        private void _testProgressEvent(object sender, TestProgressEventArgs e) {

            // Null messages are skipped rather than logged.
            if (e.Message != null) {
                AddHistoryMessage(e.Message);
            }
        }


        private void _testProgressBarUpdateEvent(object sender, ProgressBarEventArgs pbea) {
            SetProgressBarValue(pBar, pbea.ProgressBarValue);           
        }

        /// <summary>
        /// Logs every message, then takes time off the countdown as steps advance.
        /// </summary>
        private void _progressMessageEvent(object sender, ProgressMessageEventArgs e) {

            AddHistoryMessage(e.Message);

            #region Update ETC to complete

            // Trace from _currentStep = 1: CurrentStep 2 raises _currentStep to 2 and takes off 2
            // - 1 = 1 step; CurrentStep 3 then gives 3 - 2 = 1. A repeated CurrentStep takes off
            // one step more each time it repeats.
            if (e.CurrentStep - 1 > 0) {

                _currentStep++;

                _recalculateEstimatedTestTime(_currentStep - (e.CurrentStep - 1));

            }
            else {
                
                // At step 1 or below, only the final event removes a step.
                if (e.TestEnd) {
                    _recalculateEstimatedTestTime(1);
                }
            }

            #endregion
        }
        #endregion

        #region Public Methods

        /// <summary>
        /// Splits seconds into minutes and remainder, e.g. 125 gives "2.05" in the minutes form and
        /// 45 gives "45" in the seconds form. Negative input lands in the seconds branch and shows
        /// 0, e.g. -90 gives quotient -1 and remainder -30.
        /// </summary>
        private void _time(int seconds) {
            int intTimeRemainder = 0;
            long lngTimeMinutes = 0;
            
            lngTimeMinutes = Math.DivRem(seconds, (int)60, out intTimeRemainder);

            if (lngTimeMinutes <= 0) {
                _lbETC.Text = FxVMAUtils.GetFormConstFromResx(_rsm, this, "_LBETC") + " "
                        + (intTimeRemainder <= 0 ? "0" : intTimeRemainder.ToString()) + " "
                        + FxVMAUtils.GetFormConstFromResx(_rsm, this, "_LBLSECONDS");
            }
            else {
                _lbETC.Text = FxVMAUtils.GetFormConstFromResx(_rsm, this, "_LBETC") + " "
                        + lngTimeMinutes.ToString() + "."
                        + intTimeRemainder.ToString().PadLeft(2, '0') + " "
                        + FxVMAUtils.GetFormConstFromResx(_rsm, this, "_LBLMINUTES");
            }
        }

        /// <summary>
        /// The result is set after Close returns; callers read WizardPageResult once the form has
        /// closed.
        /// </summary>
        public virtual void OnNext() {
            Close();
            _wizardPageResult = PageResult.eNext;
        }

        public virtual void OnBack() {
            Close();
            _wizardPageResult = PageResult.eBack;
        }
        
        /// <summary>
        /// Manages the cancel and the ends of the TEST (execute the stopTest)
        /// </summary>
        public virtual void OnCancel() {
            // While testing, Yes only asks the manager to stop and the form stays open;
            // _stopTestEvent closes it when the manager raises StopTestEvent. After the test, Yes
            // closes with eCancel and No leaves everything unchanged.
            DialogResult res = DialogResult.No;
            string sMess1 = string.Empty;
            string sMess2 = string.Empty;
            string sTitle1 = string.Empty;
            string sTitle2 = string.Empty;
            
            sMess1 = FxVMAUtils.GetFormConstFromResx(_rsm, this, "MESSSTOP");
            sTitle1 = FxVMAUtils.GetFormConstFromResx(_rsm, this, "MESSSTOPTITLE");

            sMess2 = FxVMAUtils.GetFormConstFromResx(_rsm, this, "MESSCLOSE");
            sTitle2 = FxVMAUtils.GetFormConstFromResx(_rsm, this, "MESSCLOSETITLE");

            if (_isTesting) {
                res = MessageBox.Show(sMess1, sTitle1, MessageBoxButtons.YesNo);

                if (res == DialogResult.Yes) {
                    _wizardManager.StopTest();                   
                }
            }
            else {                             
                res = MessageBox.Show(sMess2, sTitle2, MessageBoxButtons.YesNo);

                if (res == DialogResult.Yes) {

                    _wizardPageResult = PageResult.eCancel;

                    this.Cursor = Cursors.Default;

                    Close();
                }                
            }
        }
        #endregion

        #region Public Properties
        public PageResult WizardPageResult {
            get {
                return _wizardPageResult;
            }
        }
        #endregion

        #region Thread Safe Methods

        private delegate void AddHistoryCallBack(string message);
        /// <summary>
        /// Each line is "HH:mm:ss: message" plus CRLF, e.g. "14:03:07: text"; the whole Text is
        /// reassigned on each call.
        /// </summary>
        public void AddHistoryMessage(string message) {

            if (this.InvokeRequired) {
                AddHistoryCallBack d = new AddHistoryCallBack(this.AddHistoryMessage);
                this.Invoke(d, new object[] { message });
            }
            else {
                // Focus is taken before the text changes and the caret scroll.
                txtHistory.Focus();

                txtHistory.Text += (DateTime.Now).ToString("HH:mm:ss") + ": " + message + "\r\n";

                txtHistory.ScrollToCaret();

                // Bar 1 is the vertical scroll bar. Both calls move the view to the last line so
                // the newest message stays visible. Under Mono (X11) user32 is absent.
                if (Environment.OSVersion.Platform != PlatformID.Unix) {
                    SetScrollPos(this.txtHistory.Handle, 1, this.txtHistory.Lines.Length - 1, true);
                    SendMessage(this.txtHistory.Handle, EM_LINESCROLL, 0, this.txtHistory.Lines.Length - 1);
                }
            }
        }


        private delegate void SetProgressBarValueCallback(ProgressBar pBar, int Val);
        /// <summary>
        /// Routes through Invoke when called off the UI thread, then applies the value there.
        /// </summary>
        public void SetProgressBarValue(ProgressBar pBar, int Val) {

            if (pBar.InvokeRequired) {
                SetProgressBarValueCallback d = new SetProgressBarValueCallback(SetProgressBarValue);
                this.Invoke(d, new object[] { pBar, Val });
            }
            else {
                // The first call while the bar is at 0 drops Val and sets 1; later calls write
                // Val. E.g. after Load sets 0, an update of 40 shows 1 and a following 50 shows
                // 50. ProgressBar.Value throws ArgumentOutOfRangeException outside Minimum to
                // Maximum, here 0 to 100.
                if (pBar.Value == 0) {
                    //- fix per bug della progressbar, bar che inizialmente è settata a 0 e impiega da 0
                    //- a 100 109 secondi prima di attivarsi
                    pBar.Value = 1;
                }
                else {
                    pBar.Value = Val;
                }
            }
        }

        #endregion

        #region UI Methods

        /// <summary>
        /// Initializzes some controls parameter from Resource
        /// </summary>
        /// <returns></returns>
        private void _initializeControls() {

            // Each button's text is looked up with its control Name as the key.
            FxVMAUtils.SetFormTextFromResx(_rsm, this);

            _btnBack.Text = FxVMAUtils.GetGenericConstFromResx(_rsm, _btnBack.Name);
            _btnCancel.Text = FxVMAUtils.GetGenericConstFromResx(_rsm, _btnCancel.Name);
            _btnGo.Text = FxVMAUtils.GetGenericConstFromResx(_rsm, _btnGo.Name);

            FxVMAUtils.SetFormControlTextFromResx(_rsm, this, _lbETC);
        }

        /// <summary>
        /// Protected accessors let subclasses reach the manager and the three wizard buttons.
        /// </summary>
        protected FxVMAWizardManager IN2ClientPlugin {
            get { return _wizardManager; }
        }

        protected Button ButtonBack {
            get {
                return _btnBack;
            }
        }

        protected Button ButtonCancel {
            get {
                return _btnCancel;
            }
        }

        protected Button ButtonNext {
            get {
                return _btnGo;
            }
        }
        #endregion

        private delegate void RecalculateEstimatedTestTimeCallBack(int stepToDecrease);
        /// <summary>
        /// Takes stepToDecrease whole steps off the running total and redraws the label, e.g. 120 -
        /// 12 × 1 = 108 s, shown as "1.48" minutes. The total may go below zero, which _time shows
        /// as 0 seconds.
        /// </summary>
        private void _recalculateEstimatedTestTime(int stepToDecrease) {

            if (this.InvokeRequired) {
                RecalculateEstimatedTestTimeCallBack d = new RecalculateEstimatedTestTimeCallBack(_recalculateEstimatedTestTime);
                this.Invoke(d, new object[] { stepToDecrease });
            }
            else {
                _totalTime -= _stepTime * stepToDecrease;
                _time(_totalTime);
            }
        }
    }
}
