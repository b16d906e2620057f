/*
 * Shows the progress of loading a session file into the client and lists one report row per step
 * or device. The three-argument constructor subscribes to the client's progress event and to the
 * session manager's load, execute and abort events, then builds the report columns and all visible
 * text from the resource manager. When the form is first shown it opens the file and hands the
 * stream to the session manager. The handlers may be raised on another thread, so they marshal to
 * the UI thread to add rows and move the bar. Execute or abort stops the animation and turns the
 * abort button into a close button, and Dispose unsubscribes the handlers.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Resources;
using System.Text;
using System.Windows.Forms;
using JALBERIO.FXCommProN2.Client;
using JALBERIO.FXCommProN2.Client.Session;
using JALBERIO.FXCommProN2.UI.Properties;
using JALBERIO.UI.UserControls;


namespace JALBERIO.FXCommProN2.UI
{
    /// <summary>
    /// 載入Session檔並顯示操作進度
    /// </summary>
    public class frmSession : Form
    {
        #region Fields

        /// <summary>
        /// Share of the report list's width given to each column in _InitUI; the three add up to
        /// 100.
        /// </summary>
        private const int REPORT_COLUMN_OPERATION_PERCENT = 30;
        private const int REPORT_COLUMN_STATUS_PERCENT = 30;
        private const int REPORT_COLUMN_DESCRIPTION_PERCENT = 40;
     
        /// <summary>
        /// Path of the session file opened in frmSession_Shown.
        /// </summary>
        private string _fileSessionPath;
        private IN2Client _n2Client;

        /// <summary>
        /// Source of every visible string: form title, column titles, button text and the report
        /// messages whose keys come in the event args.
        /// </summary>
        private ResourceManager _rsm;

        #endregion

        #region Constructors

        /// <summary>
        /// default constructor
        /// </summary>
        public frmSession()
        {
            // Only builds the designer controls: the client, path and resource manager stay unset,
            // no events are wired and _InitUI is not run.
            InitializeComponent();
        }

        /// <summary>
        /// extend args constructor
        /// </summary>
        /// <param name="n2Client"></param>
        /// <param name="fileSessionPath"></param>
        /// <param name="rsm"></param>
        public frmSession(IN2Client n2Client, string fileSessionPath, ResourceManager rsm)
        {
            InitializeComponent();

            this._n2Client = n2Client;
            this._fileSessionPath = fileSessionPath;
            this._rsm = rsm;

            // Subscribing here, before the form is shown, means the handlers are attached before
            // frmSession_Shown calls Load, so no early progress or load message is missed.
            this._n2Client.ProgressBarUpdateEvent += new ProgressBarHandler(_n2Client_ProgressBarUpdateEvent);
            this._n2Client.SessionManager.LoadExecuteEvent += new EventHandler<SessMgrLoadExecuteEventArgs>(SessionManager_LoadExecuteEvent);
            this._n2Client.SessionManager.SessMgrLoadEvent += new EventHandler<SessMgrLoadEventArgs>(SessionManager_SessMgrLoadEvent);
            this._n2Client.SessionManager.LoadAbortEvent += new EventHandler<EventArgs>(SessionManager_LoadAbortEvent);

            this._InitUI();
        }

        #endregion

        #region Events

        /// <summary>
        /// 中斷 or 確認 按鈕 的Click事件Handler
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void _btnOk_Abort_Click(object sender, EventArgs e)
        {
            // The button has two roles told apart by its text: _InitUI sets the abort text, and
            // the execute and abort handlers switch it to the ABORT_OK text. So the first click
            // aborts the running load and a click after the load has ended closes the form.
            if (btnOk_Abort.Text.Equals(this._rsm.GetString("KEY_SESSION_FORM_BTN_ABORT_OK")))
            {
                this.Close();
            }
            else
            {
                this._n2Client.SessionManager.Abort();
            }
        }

        /// <summary>
        /// 表單Shown事件的Handler
        /// 可以載入動畫顯示時再進行送出Session共程
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void frmSession_Shown(object sender, EventArgs e)
        {
            // Opened in Shown rather than the constructor so the form and its animation are on
            // screen before loading starts.
            // Load reads the whole file before it queues its work: the file is closed again here, so
            // the UI session manager can open it when the load has executed.
            try
            {
                using (System.IO.Stream stream = new System.IO.FileStream(this._fileSessionPath, System.IO.FileMode.Open))
                    this._n2Client.SessionManager.Load(stream);
            }
            catch (Exception)
            {
                // A file that cannot be loaded ends the load as a failed step of the load does.
                this.SessionManager_SessMgrLoadEvent(this, new SessMgrLoadEventArgs("KEY_SESSION_EXECUTE", "KEY_SESSION_OPERATION_FAILED", Color.Red));
                // Both handlers are called directly on the UI thread here; their InvokeRequired
                // checks are false, so they update the controls at once.
                this.SessionManager_LoadAbortEvent(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// 將Session載入的訊息寫入報告
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void SessionManager_SessMgrLoadEvent(object sender, SessMgrLoadEventArgs e)
        {
            // The event args carry resource keys, not text; both the operation and the status are
            // looked up here before the row is written.
            this._writeReport(this._rsm.GetString(e.Operation), this._rsm.GetString(e.Text), e.TxtColor);
        }

        /// <summary>
        /// 當載入執行動作完成後會觸發此事件，
        /// 進度條完成且畫面顯示完成訊息
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="smleea"></param>
        private void SessionManager_LoadExecuteEvent(object sender, SessMgrLoadExecuteEventArgs smleea)
        {
            // set progressBar value to 100%
            if (this._OperationProgressBar.Value != 100)
            {
                // The bar may already be at 100 from the last progress update; the check skips a
                // second marshalled set in that case.
                this._setProgressBarValue(this._OperationProgressBar, 100);
            }

            // show report
            this._writeReport(this._rsm.GetString("KEY_SESSION_EXECUTE"), string.Empty, Color.Green);

            // set process animation bar
            ((NeverEndProgressBar)osProgress).AutoProgress = false;
            // From here on a click closes the form instead of aborting.
            this.btnOk_Abort.Text = this._rsm.GetString("KEY_SESSION_FORM_BTN_ABORT_OK");
        }

        /// <summary>
        /// interrupt事件的Handler, 當中斷執行的會觸發此事件
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void SessionManager_LoadAbortEvent(object sender, EventArgs e)
        {
            // show report
            this._writeReport(this._rsm.GetString("KEY_SESSION_EXECUTE"), this._rsm.GetString("KEY_SESSION_FORM_BTN_ABORT"), Color.Red);

            // set process animation bar
            ((NeverEndProgressBar)osProgress).AutoProgress = false;
           
            // set progressBar value to 100%
            this._setProgressBarValue(this._OperationProgressBar, 100);

            // change button text value
            this.btnOk_Abort.Text = this._rsm.GetString("KEY_SESSION_FORM_BTN_ABORT_OK");
        }

        /// <summary>
        /// 進度條的數值更新的Handler
        /// 並將各裝置的結果寫入報告
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="pbea"></param>
        private void _n2Client_ProgressBarUpdateEvent(object sender, ProgressBarEventArgs pbea)
        {
            Color txtColor;
            String operation = String.Empty;

            // UserData is read as the device's serialization info; its Device name labels the rows
            // and its ReportCodes decide what is written.
            IDeviceSerializationInfo dvsi = pbea.UserData as IDeviceSerializationInfo;

            // With no report codes the device is still in progress: one neutral row in the list's
            // own text colour says it is loading.
            if(dvsi.ReportCodes.Count == 0)
            {
                txtColor = this.lstvReport.ForeColor;
                this._writeReport("loading " + dvsi.Device.Name + "...", "", txtColor);
            }
            else
            {
                // Each report code adds one row with the device name in the first column and the
                // looked-up status in the second.
                foreach(JALBERIO.FXCommProN2.Client.SerializationResult code in dvsi.ReportCodes)
                {
                    // Red is the default, so every code except eDeviceSuccessLoaded shows red.
                    txtColor = System.Drawing.Color.Red;
                    switch (code)
                    {
                        case JALBERIO.FXCommProN2.Client.SerializationResult.eDeviceSuccessLoaded:
                            {
                                operation = this._rsm.GetString("KEY_SESSION_OPERATION_DONE");
                                txtColor = Color.Green;
                            }
                            break;
                        case JALBERIO.FXCommProN2.Client.SerializationResult.eDeviceNotFound:
                            {
                                operation = this._rsm.GetString("KEY_SESSION_DEVICE_NOT_FOUND");
                            }
                            break;
                        case JALBERIO.FXCommProN2.Client.SerializationResult.eDeviceIdMismatch:
                            {
                                operation = this._rsm.GetString("KEY_SESSION_DEVICE_ID_MISMATCH");
                            }
                            break;
                        case JALBERIO.FXCommProN2.Client.SerializationResult.eApplicationIdMismatch:
                            {
                                operation = this._rsm.GetString("KEY_SESSION_APPLICATION_ID_MISMATCH");
                            }
                            break;
                        case JALBERIO.FXCommProN2.Client.SerializationResult.eFamilyIdMismatch:
                            {
                                operation = this._rsm.GetString("KEY_SESSION_FAMILY_ID_MISMATCH");
                            }
                            break;
                        case JALBERIO.FXCommProN2.Client.SerializationResult.eDeviceInconsistent:
                            {
                                operation = this._rsm.GetString("KEY_SESSION_DEVICE_INCONSISTENT");
                            }
                            break;
                    }
                    // A code that matches no case keeps the status text of the previous code in
                    // this loop, or an empty string on the first pass, and still shows red.
                    this._writeReport(dvsi.Device.Name, operation, txtColor);
                }
            }
            // The bar keeps its default range of 0 to 100, so ProgressBarValue must stay inside
            // it; ProgressBar.Value throws ArgumentOutOfRangeException outside that range.
            this._setProgressBarValue(this._OperationProgressBar, pbea.ProgressBarValue);
        }


        #endregion
        #region Methods

        /// <summary>
        /// 初始化表單上所有的UI元件
        /// 此方法一定要在所有的propert和event都註冊完成之後才可以執行
        /// </summary>
        private void _InitUI()
        {
            // init report list
            // set header width
            ColumnHeader columnHeader = null;
            // Details view is needed for the column headers and sub-items that _writeReport fills.
            this.lstvReport.View = View.Details;
            this.lstvReport.GridLines = true;

            columnHeader = this.lstvReport.Columns.Add(this._rsm.GetString("KEY_SESSION_REPORT_OPERATION_COLUMN_TITLE"));
            // Width is taken from the designer size of 665, so 665 * 30 / 100 gives 199 pixels in
            // integer maths, the same for the status column.
            columnHeader.Width = this.lstvReport.Width * REPORT_COLUMN_OPERATION_PERCENT / 100;

            columnHeader = this.lstvReport.Columns.Add(this._rsm.GetString("KEY_SESSION_REPORT_STATUS_COLUMN_TITLE"));
            columnHeader.Width = this.lstvReport.Width * REPORT_COLUMN_STATUS_PERCENT / 100;

            columnHeader = this.lstvReport.Columns.Add(this._rsm.GetString("KEY_SESSION_REPORT_DESCRIPTION_COLUMN_TITLE"));
            // This divisor is 30 + 30 + 40 + 1 = 101, not 100: 665 * 40 / 101 gives 263, so the
            // three columns take 661 of the 665 pixels.
            columnHeader.Width = this.lstvReport.Width * REPORT_COLUMN_DESCRIPTION_PERCENT / (REPORT_COLUMN_OPERATION_PERCENT + REPORT_COLUMN_STATUS_PERCENT + REPORT_COLUMN_DESCRIPTION_PERCENT + 1);

            ((NeverEndProgressBar)this.osProgress).BackColor = this.panelEx1.Style.BackColor2.Color;

            ((NeverEndProgressBar)this.osProgress).Focus();
            ((NeverEndProgressBar)this.osProgress).Visible = true;
            
            this._OperationProgressBar.Visible = true;
            
            this.Text = this._rsm.GetString("KEY_SESSION_FORM_TITLE");

            // The abort text is the starting state that _btnOk_Abort_Click compares against the
            // ABORT_OK text.
            this.btnOk_Abort.Text = this._rsm.GetString("KEY_SESSION_FORM_BTN_ABORT");
            this.btnOk_Abort.Tag = this._rsm.GetString("KEY_SESSION_FORM_BTN_ABORT");
            
            this.Icon = Resources.session;

            // Action event
            this.btnOk_Abort.Click += new EventHandler(this._btnOk_Abort_Click);

        }

        /// <summary>
        /// 由於是從子執行緒更新UI的畫面所以需要使用invoke
        /// </summary>
        /// <param name="pBar"></param>
        /// <param name="Val"></param>
        private void _setProgressBarValue(ProgressBar pBar, int Val)
        {
            // Progress updates can come from a worker thread; Invoke runs the same method again on
            // the form's thread, where InvokeRequired is false and the value is set. Invoke blocks
            // the caller until that is done.
            if (pBar.InvokeRequired)
            {
                setProgressBarValueCallback d = new setProgressBarValueCallback(_setProgressBarValue);
                this.Invoke(d, new object[] { pBar, Val });
                return;
            }
            pBar.Value = Val;
        }

        /// <summary>
        /// 寫入一筆報告
        /// </summary>
        /// <param name="operation"></param>
        /// <param name="text"></param>
        /// <param name="txtColor"></param>
        private void _writeReport(String operation, String text, Color txtColor)
        {
            // Same marshalling as _setProgressBarValue: the call is repeated on the UI thread with
            // the same arguments, and the calling thread waits for it.
            if (this.lstvReport.InvokeRequired)
            {
                this.Invoke((MethodInvoker)delegate { this._writeReport(operation, text, txtColor); });
                return;
            }
            ListViewItem lstvItem = null;
            lstvItem = new ListViewItem(operation);
            this.lstvReport.Items.Add(lstvItem);
            // Without this the sub-item colour would be ignored and the row would use the item's
            // own style, so red and green status text depends on it.
            lstvItem.UseItemStyleForSubItems = false;

            lstvItem.SubItems.Add(text, txtColor, lstvItem.BackColor, lstvItem.Font);
            // Scroll viewer rows into view when list too long 
            lstvItem.EnsureVisible();

            // Repaints the list at once so each row appears while the load is still running.
            lstvReport.Refresh();
        }

        /// <summary>
        /// release resource
        /// </summary>
        /// <param name="disposing"></param>
        protected override void Dispose(bool disposing)
        {
            // A new delegate for the same method and form equals the one added in the constructor,
            // so these lines remove those subscriptions and the client stops calling into a closed
            // form.
            this._n2Client.ProgressBarUpdateEvent -= new ProgressBarHandler(_n2Client_ProgressBarUpdateEvent);
            this._n2Client.SessionManager.LoadExecuteEvent -= new EventHandler<SessMgrLoadExecuteEventArgs>(SessionManager_LoadExecuteEvent);
            this._n2Client.SessionManager.SessMgrLoadEvent -= new EventHandler<SessMgrLoadEventArgs>(SessionManager_SessMgrLoadEvent);
            this._n2Client.SessionManager.LoadAbortEvent -= new EventHandler<EventArgs>(SessionManager_LoadAbortEvent);
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
        #endregion
        #region Delegate

        /// <summary>
        /// Lets _setProgressBarValue pass itself to Invoke with its two arguments.
        /// </summary>
        private delegate void setProgressBarValueCallback(ProgressBar pBar, int Val);

        #endregion

        #region Windows Form Designer generated code

        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components;

        private DevComponents.DotNetBar.PanelEx panelEx1;
        private System.Windows.Forms.Button btnOk_Abort;
        private System.Windows.Forms.PictureBox pictureBox3;
        private System.Windows.Forms.PictureBox pictureBox2;
        private System.Windows.Forms.PictureBox pictureBox1;
        private System.Windows.Forms.PictureBox picComputer;
        /// <summary>
        /// Step bar driven by progress events; no Minimum or Maximum is set, so it runs 0 to 100.
        /// </summary>
        private System.Windows.Forms.ProgressBar _OperationProgressBar;
        /// <summary>
        /// Animated bar that starts with AutoProgress on and is stopped by the execute and abort
        /// handlers.
        /// </summary>
        private DoubleBufferProgressBar osProgress;
        private System.Windows.Forms.PictureBox picNetwork;

        /// <summary>
        /// Report list filled by _writeReport; its designer width is the base for the column widths
        /// in _InitUI.
        /// </summary>
        private System.Windows.Forms.ListView lstvReport;

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmSession));
            this.panelEx1 = new DevComponents.DotNetBar.PanelEx();
            this.lstvReport = new System.Windows.Forms.ListView();
            this.btnOk_Abort = new System.Windows.Forms.Button();
            this.pictureBox3 = new System.Windows.Forms.PictureBox();
            this.pictureBox2 = new System.Windows.Forms.PictureBox();
            this.pictureBox1 = new System.Windows.Forms.PictureBox();
            this.picComputer = new System.Windows.Forms.PictureBox();
            this._OperationProgressBar = new System.Windows.Forms.ProgressBar();
            this.osProgress = new DoubleBufferProgressBar();
            this.picNetwork = new System.Windows.Forms.PictureBox();
            this.panelEx1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox3)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox2)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.picComputer)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.picNetwork)).BeginInit();
            this.SuspendLayout();
            // 
            // panelEx1
            // 
            this.panelEx1.CanvasColor = System.Drawing.SystemColors.Control;
            this.panelEx1.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
            this.panelEx1.Controls.Add(this.lstvReport);
            this.panelEx1.Controls.Add(this.btnOk_Abort);
            this.panelEx1.Controls.Add(this.pictureBox3);
            this.panelEx1.Controls.Add(this.pictureBox2);
            this.panelEx1.Controls.Add(this.pictureBox1);
            this.panelEx1.Controls.Add(this.picComputer);
            this.panelEx1.Controls.Add(this._OperationProgressBar);
            this.panelEx1.Controls.Add(this.osProgress);
            this.panelEx1.Controls.Add(this.picNetwork);
            this.panelEx1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panelEx1.Location = new System.Drawing.Point(0, 0);
            this.panelEx1.Name = "panelEx1";
            this.panelEx1.Size = new System.Drawing.Size(691, 395);
            this.panelEx1.Style.Alignment = System.Drawing.StringAlignment.Center;
            this.panelEx1.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground;
            this.panelEx1.Style.BackColor2.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2;
            this.panelEx1.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine;
            this.panelEx1.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
            this.panelEx1.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText;
            this.panelEx1.Style.GradientAngle = 90;
            this.panelEx1.TabIndex = 5;
            // 
            // lstvReport
            // 
            this.lstvReport.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
            this.lstvReport.Location = new System.Drawing.Point(15, 213);
            this.lstvReport.MultiSelect = false;
            this.lstvReport.Name = "lstvReport";
            this.lstvReport.Size = new System.Drawing.Size(665, 149);
            this.lstvReport.TabIndex = 9;
            this.lstvReport.UseCompatibleStateImageBehavior = false;
            // 
            // btnOk_Abort
            // 
            this.btnOk_Abort.Location = new System.Drawing.Point(612, 368);
            this.btnOk_Abort.Name = "btnOk_Abort";
            this.btnOk_Abort.Size = new System.Drawing.Size(69, 24);
            this.btnOk_Abort.TabIndex = 7;
            this.btnOk_Abort.UseVisualStyleBackColor = true;
            // 
            // pictureBox3
            // 
            this.pictureBox3.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.pictureBox3.Image = Resources._03_ToolName;
            this.pictureBox3.Location = new System.Drawing.Point(419, 0);
            this.pictureBox3.Name = "pictureBox3";
            this.pictureBox3.Size = new System.Drawing.Size(272, 75);
            this.pictureBox3.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pictureBox3.TabIndex = 6;
            this.pictureBox3.TabStop = false;
            // 
            // pictureBox2
            // 
            this.pictureBox2.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.pictureBox2.Image = Resources._02_ResizableArea;
            this.pictureBox2.Location = new System.Drawing.Point(208, 0);
            this.pictureBox2.MinimumSize = new System.Drawing.Size(30, 75);
            this.pictureBox2.Name = "pictureBox2";
            this.pictureBox2.Size = new System.Drawing.Size(213, 75);
            this.pictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pictureBox2.TabIndex = 5;
            this.pictureBox2.TabStop = false;
            // 
            // pictureBox1
            // 
            this.pictureBox1.Image = Resources._01_Logo;
            this.pictureBox1.Location = new System.Drawing.Point(0, 0);
            this.pictureBox1.Name = "pictureBox1";
            this.pictureBox1.Size = new System.Drawing.Size(210, 75);
            this.pictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pictureBox1.TabIndex = 4;
            this.pictureBox1.TabStop = false;
            // 
            // picComputer
            // 
            this.picComputer.Image = Resources.computer;
            this.picComputer.Location = new System.Drawing.Point(16, 105);
            this.picComputer.Name = "picComputer";
            this.picComputer.Size = new System.Drawing.Size(74, 72);
            this.picComputer.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.picComputer.TabIndex = 1;
            this.picComputer.TabStop = false;
            // 
            // _OperationProgressBar
            // 
            this._OperationProgressBar.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this._OperationProgressBar.Location = new System.Drawing.Point(16, 185);
            this._OperationProgressBar.Name = "_OperationProgressBar";
            this._OperationProgressBar.Size = new System.Drawing.Size(665, 20);
            this._OperationProgressBar.TabIndex = 3;
            // 
            // osProgress
            // 
            this.osProgress.AutoProgress = true;
            this.osProgress.AutoProgressSpeed = 180;
            this.osProgress.ForeColor = System.Drawing.Color.Transparent;
            this.osProgress.Location = new System.Drawing.Point(104, 132);
            this.osProgress.Name = "osProgress";
            this.osProgress.NormalImage = Resources.Blue_Gray;
            this.osProgress.PointImage = Resources.Blue_Ball;
            this.osProgress.Position = 21;
            this.osProgress.ProgressStyle = NeverEndProgressBar.OSProgressStyleConstants.LeftAndRight;
            this.osProgress.ProgressType = NeverEndProgressBar.OSProgressTypeConstants.Graphic;
            this.osProgress.Size = new System.Drawing.Size(504, 18);
            this.osProgress.TabIndex = 0;
            // 
            // picNetwork
            // 
            this.picNetwork.Image = Resources.network;
            this.picNetwork.Location = new System.Drawing.Point(625, 114);
            this.picNetwork.Name = "picNetwork";
            this.picNetwork.Size = new System.Drawing.Size(55, 55);
            this.picNetwork.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.picNetwork.TabIndex = 2;
            this.picNetwork.TabStop = false;
            // 
            // frmSession
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(691, 395);
            this.Controls.Add(this.panelEx1);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.Name = "frmSession";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "frmSession";
            this.Shown += new System.EventHandler(this.frmSession_Shown);
            this.panelEx1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox3)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox2)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.picComputer)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.picNetwork)).EndInit();
            this.ResumeLayout(false);
        }

        #endregion
    }
}
