/*
 * Runs one wizard page that follows a device test driven by an IFxVMAWizardManager. It shows a
 * progress bar, a countdown of the estimated time and a timestamped history log. The form
 * subscribes to the manager's test events on Load and detaches them on close. The handlers can be
 * called from other threads, so each UI update is moved onto the UI thread through Invoke before
 * it touches a control. After the form closes, the caller reads WizardPageResult to learn whether
 * the user chose Next, Back or Cancel.
 */
using System;
using System.Windows.Forms;
using JALBERIO.CommPro.VMA.Interfaces;

namespace JALBERIO.CommPro.VMA.UI
{
    public partial class FxVMAsTestingForm : Form
    {

        #region Private Member

        [System.Runtime.InteropServices.DllImport("user32.dll")]
        private static extern int SetScrollPos(IntPtr hWnd, int nBar, int nPos, bool bRedraw);

        /// <summary>
        /// These delegate types let the matching methods call themselves again through
        /// Control.Invoke when they are reached from a thread other than the UI thread.
        /// </summary>
        private delegate void AddHistoryCallBack(string message);
        private delegate void SetProgressBarValueCallback(ProgressBar pBar, int Val);
        private delegate void RecalculateEstimatedTestTimeCallBack(int stepToDecrease);

        [System.Runtime.InteropServices.DllImport("user32.dll")]
        private static extern int SendMessage(IntPtr hWnd, int wMsg, int wParam, int lParam);

        /// <summary>
        /// EM_LINESCROLL is the Win32 edit-control message that scrolls by a line count, and
        /// SB_VERT selects the vertical scroll bar in SetScrollPos.
        /// </summary>
        private const int EM_LINESCROLL = 0xB6;
        private const int SB_VERT = 1;

        private IFxVMAWizardManager _wizardManager;
        /// <summary>
        /// Counts progress messages that carry a step number above 1, starting from 1, so that
        /// _progressMessageEvent can tell how many step times to subtract.
        /// </summary>
        private int _currentStep = 1;
        private int _totalTime;
        /// <summary>
        /// _totalTime holds the remaining seconds shown in the countdown, and _stepTime is the
        /// share of one test step that each recalculation subtracts.
        /// </summary>
        private int _stepTime;
        /// <summary>
        /// Decides what Cancel does: while true it offers to stop the test, and once false it
        /// offers to close the page.
        /// </summary>
        private bool _isTesting;
        protected PageResult _wizardPageResult;
        #endregion

        #region Constructors
        public FxVMAsTestingForm()
        {
            InitializeComponent();
        }

        public FxVMAsTestingForm(IFxVMAWizardManager p)
            : this()
        {
            _wizardManager = p;
            // Defaults to cancel, so any close that does not pass through OnNext or OnBack reports
            // eCancel.
            _wizardPageResult = PageResult.eCancel;

            // Next stays disabled until _testEndEvent finds a tested device that was online, and
            // Back is never enabled by this class.
            _btnGo.Enabled = false;
            _btnCancel.Enabled = true;
            _btnBack.Enabled = false;

            _initializeControls();
        }

        #endregion

        #region Events
        
        private void FxVMAsTestingForm_Load(object sender, EventArgs e)
        {
            pBar.Value = 0;
            _isTesting = true;
            _wizardManager.TestStartEvent += new EventHandler<EventArgs>(_testStartEvent);
            _wizardManager.TestEndEvent += new EventHandler<EventArgs>(_testEndEvent);
            _wizardManager.StopTestEvent += new EventHandler<EventArgs>(_stopTestEvent);
            _wizardManager.TestProgressEvent += new EventHandler<TestProgressEventArgs>(_testProgressEvent);
            _wizardManager.TestProgressBarUpdateEvent += new VMAPBarHandler(_testProgressBarUpdateEvent);
            _wizardManager.ProgressMessageEvent += new EventHandler<ProgressMessageEventArgs>(_progressMessageEvent);
            // The countdown starts with 20% added to the estimate; for example, an estimate of 100
            // gives 100 + 20 = 120 seconds.
            _totalTime = (int)_wizardManager.EstimatedTestTime + (int)(_wizardManager.EstimatedTestTime * 0.20);
            // For example, an estimate of 100 with 5 steps gives a _stepTime of 20 seconds.
            _stepTime = (int)(_wizardManager.EstimatedTestTime / _wizardManager.NumOfSteps);
            // Replaces the label text set by _initializeControls until _testStartEvent writes the
            // first countdown.
            _lbETC.Text = FxVMAUtils.GetConstFromResx(eFxVMALocalization.FXVMAS_TESTING_FORM_WRITING_PARAMETERS.ToString());
            Cursor = Cursors.WaitCursor;
        }

        private void FxVMAsTestingForm_FormClosed(object sender, FormClosedEventArgs e)
        {
            _wizardManager.StopTestEvent -= new EventHandler<EventArgs>(_testEndEvent);
            _wizardManager.TestProgressBarUpdateEvent -= new VMAPBarHandler(_testProgressBarUpdateEvent);
            _wizardManager.TestProgressEvent -= new EventHandler<TestProgressEventArgs>(_testProgressEvent);
            _wizardManager.TestEndEvent -= new EventHandler<EventArgs>(_testEndEvent);
            _wizardManager.ProgressMessageEvent -= new EventHandler<ProgressMessageEventArgs>(_progressMessageEvent);
        }



        /// <summary>
        /// Click del button Next.
        /// </summary>
        private void _btnGo_Click(object sender, EventArgs e)
        {
            OnNext();
        }

        /// <summary>
        /// Click del button Back.
        /// </summary>
        private void _btnMainBack_Click(object sender, EventArgs e)
        {
            OnBack();
        }

        /// <summary>
        /// Click del button Cancel.
        /// </summary>
        private void _btnCancel_Click(object sender, EventArgs e)
        {
            OnCancel();
        }

        private void _testProgressEvent(object sender, TestProgressEventArgs e)
        {
            if (e.Message != null)
            {
                AddHistoryMessage(e.Message);
            }
        }

        private void _progressMessageEvent(object sender, ProgressMessageEventArgs e)
        {
            AddHistoryMessage(e.Message);
            // Only step numbers of 2 or more change the count. For example, with _currentStep at
            // 1, a message for step 2 makes _currentStep 2 and subtracts 2 - 1 = 1 step. A later
            // message for step 3 makes it 3 and again subtracts 3 - 2 = 1 step.
            if (e.CurrentStep - 1 > 0)
            {
                _currentStep = _currentStep + 1;
                _recalculateEstimatedTestTime(_currentStep - (e.CurrentStep - 1));
            }
            else
            {
                // A message with no step above 1 still takes one step time off the countdown when
                // it marks the end of the test.
                if (e.TestEnd == true)
                {
                    _recalculateEstimatedTestTime(1);
                }
            }
        }

        private void _testStartEvent(object sender, EventArgs e)
        {
            _time(_totalTime);
        }


        private void _testEndEvent(object sender, EventArgs e)
        {
            if (InvokeRequired == true)
            {
                this.Invoke(new EventHandler<EventArgs>(_testEndEvent), new object[] { sender, e });
                return;
            }
            // Once this is false, Cancel asks whether to close the page instead of whether to stop
            // the test.
            _isTesting = false;
            string startMessage = string.Empty;
            string message = string.Empty;
            string title = string.Empty;
            bool found = false;

            startMessage = FxVMAUtils.GetConstFromResx(eFxVMALocalization.FXVMAS_TESTING_FORM_MESS_END.ToString());
            message = FxVMAUtils.GetConstFromResx(eFxVMALocalization.FXVMAS_TESTING_FORM_TEST_COMPLETED.ToString());
            title = FxVMAUtils.GetConstFromResx(eFxVMALocalization.FXVMAS_TESTING_FORM_MESS_TITLE.ToString());

            AddHistoryMessage(startMessage);
            SetProgressBarValue(pBar, 100);
            _time(0);
            Cursor = Cursors.Default;
            MessageBox.Show(message, title);
            // Next is enabled only when at least one device marked for testing was online during
            // the test; otherwise Cancel is the only way to leave the page.
            foreach (IFxVMADeviceData _f in _wizardManager.IFxVMADeviceDatas())
            {
                if (_f.ToBeTested && _f.NetStatusDuringTest == eFxVMANetworkStatus.Online)
                {
                    found = true;
                    break;
                }
            }
            if (found)
            {
                _btnGo.Enabled = true;
            }
        }


        private void _stopTestEvent(object sender, EventArgs e)
        {
            _isTesting = false;
            // A stopped test always leaves the page as cancelled.
            _wizardPageResult = PageResult.eCancel;
            Cursor = Cursors.Default;
            Close();
        }

        private void _testProgressBarUpdateEvent(Object sender, VMAPBarEventArgs pbea)
        {
            SetProgressBarValue(pBar, pbea.ProgressBarValue);
        }

        #endregion

        #region Navigation Controls

        public virtual void OnNext()
        {
            // The result is set after Close, so a caller reading WizardPageResult sees it once the
            // form has closed.
            Close();
            _wizardPageResult = PageResult.eNext;
        }

        public virtual void OnBack()
        {
            Close();
            _wizardPageResult = PageResult.eBack;
        }

        public virtual void OnCancel()
        {
            DialogResult result = DialogResult.No;
            string mess = string.Empty;
            string title = string.Empty;
            string mess1 = string.Empty;
            string title1 = string.Empty;
            mess = FxVMAUtils.GetConstFromResx(eFxVMALocalization.FXVMAS_TESTING_FORM_MESS_STOP.ToString());
            title = FxVMAUtils.GetConstFromResx(eFxVMALocalization.FXVMAS_TESTING_FORM_MESS_STOP_TITLE.ToString());
            mess1 = FxVMAUtils.GetConstFromResx(eFxVMALocalization.FXVMAS_TESTING_FORM_MESS_CLOSE.ToString());
            title1 = FxVMAUtils.GetConstFromResx(eFxVMALocalization.FXVMAS_TESTING_FORM_MESS_CLOSE_TITLE.ToString());

            // While testing, a Yes only asks the manager to stop, and this branch does not close
            // the form itself; _stopTestEvent sets the cancel result and closes it.
            if (_isTesting == true)
            {
                result = MessageBox.Show(mess, title, MessageBoxButtons.YesNo);

                if (result == DialogResult.Yes)
                {
                    Application.DoEvents();
                    _wizardManager.StopTest(); 
                }

            }
            else
            {

                result = MessageBox.Show(mess1, title1, MessageBoxButtons.YesNo);

                if (result == DialogResult.Yes)
                {
                    _wizardPageResult = PageResult.eCancel;
                    Cursor = Cursors.Default;
                    Close();
                }
            }
        }

        /// <summary>
        /// Read by the caller after the form closes to pick the next wizard page.
        /// </summary>
        public PageResult WizardPageResult
        {
            get
            {
                return _wizardPageResult;
            }
        }

        #endregion

        #region Utility

        public void AddHistoryMessage(string message)
        {
            // Calls itself again on the UI thread, because the test events may arrive on another
            // thread.
            if (this.InvokeRequired == true)
            {
                AddHistoryCallBack d = new AddHistoryCallBack(AddHistoryMessage);
                this.Invoke(d, new object[] { message });
                return;
            }

            txtHistory.Focus();
            txtHistory.Text = txtHistory.Text + DateTime.Now.ToString("HH:mm:ss") + ": " + message + "\r\n";
            txtHistory.ScrollToCaret();
            // Under Mono (X11) user32 is absent: ScrollToCaret has shown the last line.
            if (Environment.OSVersion.Platform == PlatformID.Unix)
                return;
            // Moves the vertical scroll bar to the last line, then scrolls the text by the same
            // number of lines so the newest entry is in view.
            SetScrollPos(this.txtHistory.Handle, SB_VERT, this.txtHistory.Lines.Length - 1, true);
            SendMessage(this.txtHistory.Handle, EM_LINESCROLL, 0, this.txtHistory.Lines.Length - 1);
        }

        public void SetProgressBarValue(ProgressBar pBar, int Val)
        {
            if (pBar.InvokeRequired == true)
            {
                SetProgressBarValueCallback d = new SetProgressBarValueCallback(SetProgressBarValue);
                this.Invoke(d, new object[] { pBar, Val });
                return;
            }
            if (pBar.Value == 0)
            {
                pBar.Value = 1;
            }
            else
            {
                pBar.Value = Val;
            }
        }

        private void _initializeControls()
        {
            Text = FxVMAUtils.GetConstFromResx(eFxVMALocalization.FXVMAS_TESTING_FORM.ToString());
            _btnBack.Text = FxVMAUtils.GetConstFromResx(eFxVMALocalization.GENERIC_BTN_BACK.ToString());
            _btnCancel.Text = FxVMAUtils.GetConstFromResx(eFxVMALocalization.GENERIC_BTN_CANCEL.ToString());
            _btnGo.Text = FxVMAUtils.GetConstFromResx(eFxVMALocalization.GENERIC_BTN_GO.ToString());
            _lbETC.Text = FxVMAUtils.GetConstFromResx(eFxVMALocalization.FXVMAS_TESTING_FORM_LBL_ETC.ToString());
        }

        /// <summary>
        /// These properties give derived forms access to the navigation buttons, which work with
        /// the virtual OnNext, OnBack and OnCancel methods.
        /// </summary>
        protected Button ButtonBack
        {
            get { return _btnBack; }
        }

        protected Button ButtonCancel
        {
            get { return _btnCancel; }
        }

        protected Button ButtonNext
        {
            get { return _btnGo; }
        }

        /// <summary>
        /// Shows minutes and seconds as m.ss when the time is at least a minute; for example, 125
        /// gives 2 remainder 5, shown as "2.05" minutes. Less than a minute shows seconds only, so
        /// 45 is shown as 45 seconds. Negative values show 0 seconds: -30 gives m = 0 and s = -30,
        /// and -90 gives m = -1.
        /// </summary>
        private void _time(int  seconds)
        {
            int s = 0;
            long m = Math.DivRem(seconds, 60, out s);
                          
                        
            if (m <= 0)
            {
                _lbETC.Text = FxVMAUtils.GetConstFromResx(eFxVMALocalization.FXVMAS_TESTING_FORM_LBL_ETC.ToString()) + " " + (s <= 0 ? "0" : s.ToString()) + " " + FxVMAUtils.GetConstFromResx(eFxVMALocalization.FXVMAS_TESTING_FORM_LBL_SECONDS.ToString());
            }
            else
            {
                _lbETC.Text = FxVMAUtils.GetConstFromResx(eFxVMALocalization.FXVMAS_TESTING_FORM_LBL_ETC.ToString()) + " " + m.ToString() + "." + s.ToString().PadLeft(2, '0') + " " + FxVMAUtils.GetConstFromResx(eFxVMALocalization.FXVMAS_TESTING_FORM_LBL_MINUTES.ToString());
            }
        }

        private void _recalculateEstimatedTestTime(int stepToDecrease)
        {
            if (InvokeRequired == true)
            {
                this.Invoke(new RecalculateEstimatedTestTimeCallBack(_recalculateEstimatedTestTime), new object[] { stepToDecrease });
                return;
            }

            // Repeated subtractions can push the total below zero, and _time then shows 0. For
            // example, 120 - 20 * 1 leaves 100 seconds.
            _totalTime = _totalTime - (_stepTime * stepToDecrease);
            _time(_totalTime);
        }
        #endregion


    }
}
