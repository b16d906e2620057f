/*
 * Progress dialog shown while an operation runs. A self-animating strip shows activity, and an
 * optional bar shows the percentages that OperationServiceProgressCallBack receives. With an
 * ISyncOperation attached, Abort asks the operation to cancel, and the form closes only when that
 * operation raises AbortCompletedEvent; without one, Abort closes the form directly. Calls from
 * other threads re-enter their own method on the UI thread through Invoke and the private
 * delegates. The title bar has no close, minimize or maximize buttons.
 */
namespace JALBERIO.FXCommProBacNet.UI.Application.Forms
{
    using JALBERIO.FXCommProBacNet.Engine.Services;
    using System;
    using System.ComponentModel;
    using System.Drawing;
    using System.Windows.Forms;
    using DevComponents.DotNetBar;
    using JALBERIO.UI.UserControls;

    public class frmScanning : Form
    {
        private const int FORM_HEADER_IMAGE_HEIGHT = 75;
        private Button _btnAbort;
        private ProgressBar _OperationProgressBar;
        /// <summary>
        /// Lowered by one each time a progress report reaches 100.
        /// </summary>
        private int _numberOfOperations;
        private ISyncOperation _syncOperation;
        private IContainer components;
        private DoubleBufferProgressBar osProgress;
        private PictureBox picComputer;
        private PictureBox picNetwork;
        private PanelEx panelEx1;
        private PictureBox pictureBox3;
        private PictureBox pictureBox2;
        private PictureBox pictureBox1;
        private Label _lbAborting;

        /// <summary>
        /// Every other constructor chains through this one, so the strip is always shown and the
        /// aborting label starts hidden.
        /// </summary>
        public frmScanning(string FormTitle)
        {
            this.InitializeComponent();
            base.Text = FormTitle;
            // Matches the panel's second gradient colour so the strip blends into the background.
            this.osProgress.BackColor = this.panelEx1.Style.BackColor2.Color;
            this.osProgress.Visible = true;
            this.osProgress.Focus();
            this._lbAborting.Visible = false;
        }

        public frmScanning(string FormTitle, ISyncOperation syncOperation) : this(FormTitle)
        {
            this._lbAborting.Visible = false;
            this._syncOperation = syncOperation;
            // syncOperation must not be null. The subscription here is dereferenced without a
            // check.
            this._syncOperation.AbortCompletedEvent += new EventHandler<EventArgs>(this._AbortCompletedEvent);
        }

        /// <summary>
        /// Same as the two-argument operation constructor, except that it can also reveal the
        /// percentage bar, which the layout leaves hidden; syncOperation must not be null here
        /// either.
        /// </summary>
        public frmScanning(string FormTitle, ISyncOperation syncOperation, bool EnableProgressReport) : this(FormTitle)
        {
            this._lbAborting.Visible = false;
            this._syncOperation = syncOperation;
            this._syncOperation.AbortCompletedEvent += new EventHandler<EventArgs>(this._AbortCompletedEvent);
            if (EnableProgressReport)
            {
                this._OperationProgressBar.Visible = true;
            }
        }

        /// <summary>
        /// No operation is attached, so Abort, when shown, simply closes the form.
        /// </summary>
        public frmScanning(string FormTitle, bool enableAbort) : this(FormTitle)
        {
            this._btnAbort.Visible = enableAbort;
            this._lbAborting.Visible = false;
        }

        /// <summary>
        /// Raised by the operation once cancellation is confirmed. This is the only path that
        /// closes the form after an abort request.
        /// </summary>
        private void _AbortCompletedEvent(object sender, EventArgs e)
        {
            this._closeForm();
        }

        private void _btnAbort_Click(object sender, EventArgs e)
        {
            if (this._syncOperation != null)
            {
                // Disabling the button keeps a second abort request from being sent while the
                // first is still running.
                this._btnAbort.Enabled = false;
                this._lbAborting.Visible = true;
                this._syncOperation.AbortOperation();
            }
            else
            {
                // With no operation attached, nothing needs cancelling, so the click closes the
                // form at once.
                base.Close();
            }
        }

        private void _closeForm()
        {
            // The abort event can arrive on a worker thread, so Close is marshalled to the UI
            // thread. Invoke blocks until it has run.
            if (base.InvokeRequired)
            {
                // The delegate re-enters this method on the UI thread, where InvokeRequired is
                // false and Close runs.
                closeFormCallback method = new closeFormCallback(this._closeForm);
                base.Invoke(method);
            }
            else
            {
                base.Close();
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Designer layout: every control sits on a panel docked to fill the form, with the three
        /// header images across the top.
        /// </summary>
        private void InitializeComponent()
        {
            ComponentResourceManager manager = new ComponentResourceManager(typeof(frmScanning));
            this.osProgress = new DoubleBufferProgressBar();
            this.picComputer = new System.Windows.Forms.PictureBox();
            this.picNetwork = new System.Windows.Forms.PictureBox();
            this._OperationProgressBar = new System.Windows.Forms.ProgressBar();
            this.panelEx1 = new PanelEx();
            this._lbAborting = new System.Windows.Forms.Label();
            this._btnAbort = new System.Windows.Forms.Button();
            this.pictureBox3 = new System.Windows.Forms.PictureBox();
            this.pictureBox2 = new System.Windows.Forms.PictureBox();
            this.pictureBox1 = new System.Windows.Forms.PictureBox();
            ((ISupportInitialize) this.picComputer).BeginInit();
            ((ISupportInitialize) this.picNetwork).BeginInit();
            this.panelEx1.SuspendLayout();
            ((ISupportInitialize) this.pictureBox3).BeginInit();
            ((ISupportInitialize) this.pictureBox2).BeginInit();
            ((ISupportInitialize) this.pictureBox1).BeginInit();
            base.SuspendLayout();
            this.osProgress.AutoProgress = true;
            this.osProgress.AutoProgressSpeed = 180;
            this.osProgress.ForeColor = Color.Transparent;
            this.osProgress.Location = new Point(0x63, 0x88);
            this.osProgress.Name = "osProgress";
            this.osProgress.NormalImage = (Image) manager.GetObject("osProgress.NormalImage");
            this.osProgress.PointImage = (Image) manager.GetObject("osProgress.PointImage");
            this.osProgress.Position = 1;
            this.osProgress.ProgressStyle = DoubleBufferProgressBar.OSProgressStyleConstants.Continuous;
            this.osProgress.ProgressType = DoubleBufferProgressBar.OSProgressTypeConstants.Smooth;
            this.osProgress.Size = new Size(0x1f8, 0x12);
            this.osProgress.TabIndex = 0;
            this.osProgress.Visible = false;
            this.picComputer.Image = JALBERIO.FXCommProBacNet.UI.Application.Properties.Resources.computer;
            this.picComputer.Location = new Point(11, 0x6d);
            this.picComputer.Name = "picComputer";
            this.picComputer.Size = new Size(0x4a, 0x48);
            this.picComputer.SizeMode = PictureBoxSizeMode.StretchImage;
            this.picComputer.TabIndex = 1;
            this.picComputer.TabStop = false;
            this.picNetwork.Image = (Image) manager.GetObject("picNetwork.Image");
            this.picNetwork.Location = new Point(0x26c, 0x76);
            this.picNetwork.Name = "picNetwork";
            this.picNetwork.Size = new Size(0x37, 0x37);
            this.picNetwork.SizeMode = PictureBoxSizeMode.StretchImage;
            this.picNetwork.TabIndex = 2;
            this.picNetwork.TabStop = false;
            this._OperationProgressBar.Anchor = AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            this._OperationProgressBar.Location = new Point(11, 190);
            this._OperationProgressBar.Name = "_OperationProgressBar";
            this._OperationProgressBar.Size = new Size(0x298, 20);
            this._OperationProgressBar.TabIndex = 3;
            this._OperationProgressBar.Visible = false;
            this.panelEx1.CanvasColor = SystemColors.Control;
            this.panelEx1.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
            this.panelEx1.Controls.Add(this._lbAborting);
            this.panelEx1.Controls.Add(this._btnAbort);
            this.panelEx1.Controls.Add(this.pictureBox3);
            this.panelEx1.Controls.Add(this.pictureBox2);
            this.panelEx1.Controls.Add(this.pictureBox1);
            this.panelEx1.Controls.Add(this.picComputer);
            this.panelEx1.Controls.Add(this._OperationProgressBar);
            this.panelEx1.Controls.Add(this.osProgress);
            this.panelEx1.Controls.Add(this.picNetwork);
            this.panelEx1.Dock = DockStyle.Fill;
            this.panelEx1.Location = new Point(0, 0);
            this.panelEx1.Name = "panelEx1";
            this.panelEx1.Size = new Size(0x2ab, 0x103);
            this.panelEx1.Style.Alignment = StringAlignment.Center;
            this.panelEx1.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground;
            this.panelEx1.Style.BackColor2.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2;
            this.panelEx1.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine;
            this.panelEx1.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
            this.panelEx1.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText;
            this.panelEx1.Style.GradientAngle = 90;
            this.panelEx1.TabIndex = 4;
            this._lbAborting.AutoSize = true;
            this._lbAborting.Font = new Font("Microsoft Sans Serif", 12f, FontStyle.Bold, GraphicsUnit.Point, 0);
            this._lbAborting.ForeColor = Color.Red;
            this._lbAborting.Location = new Point(290, 0xe1);
            this._lbAborting.Name = "_lbAborting";
            this._lbAborting.Size = new Size(0x6b, 20);
            this._lbAborting.TabIndex = 8;
            this._lbAborting.Text = "Aborting......";
            this._btnAbort.Location = new Point(0x25e, 0xdf);
            this._btnAbort.Name = "_btnAbort";
            this._btnAbort.Size = new Size(0x45, 0x18);
            this._btnAbort.TabIndex = 7;
            this._btnAbort.Text = "Abort";
            this._btnAbort.UseVisualStyleBackColor = true;
            this._btnAbort.Click += new EventHandler(this._btnAbort_Click);
            this.pictureBox3.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            this.pictureBox3.Image = JALBERIO.FXCommProBacNet.UI.Application.Properties.Resources._03_ToolName;
            this.pictureBox3.Location = new Point(0x19f, 0);
            this.pictureBox3.Name = "pictureBox3";
            this.pictureBox3.Size = new Size(0x110, 0x4b);
            this.pictureBox3.SizeMode = PictureBoxSizeMode.StretchImage;
            this.pictureBox3.TabIndex = 6;
            this.pictureBox3.TabStop = false;
            this.pictureBox2.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            this.pictureBox2.Image = JALBERIO.FXCommProBacNet.UI.Application.Properties.Resources._02_ResizableArea;
            this.pictureBox2.Location = new Point(0xd0, 0);
            this.pictureBox2.MinimumSize = new Size(30, 0x4b);
            this.pictureBox2.Name = "pictureBox2";
            this.pictureBox2.Size = new Size(0xd1, 0x4b);
            this.pictureBox2.SizeMode = PictureBoxSizeMode.StretchImage;
            this.pictureBox2.TabIndex = 5;
            this.pictureBox2.TabStop = false;
            this.pictureBox1.Image = JALBERIO.FXCommProBacNet.UI.Application.Properties.Resources._01_Logo;
            this.pictureBox1.Location = new Point(0, 0);
            this.pictureBox1.Name = "pictureBox1";
            this.pictureBox1.Size = new Size(0xd2, 0x4b);
            this.pictureBox1.SizeMode = PictureBoxSizeMode.StretchImage;
            this.pictureBox1.TabIndex = 4;
            this.pictureBox1.TabStop = false;
            base.ClientSize = new Size(0x2ab, 0x103);
            base.ControlBox = false;
            base.Controls.Add(this.panelEx1);
            base.FormBorderStyle = FormBorderStyle.FixedSingle;
            base.MaximizeBox = false;
            base.MinimizeBox = false;
            base.Name = "frmScanning";
            base.ShowIcon = false;
            base.ShowInTaskbar = false;
            base.StartPosition = FormStartPosition.CenterScreen;
            this.Text = "frmScanning";
            ((ISupportInitialize) this.picComputer).EndInit();
            ((ISupportInitialize) this.picNetwork).EndInit();
            this.panelEx1.ResumeLayout(false);
            this.panelEx1.PerformLayout();
            ((ISupportInitialize) this.pictureBox3).EndInit();
            ((ISupportInitialize) this.pictureBox2).EndInit();
            ((ISupportInitialize) this.pictureBox1).EndInit();
            base.ResumeLayout(false);
        }

        /// <summary>
        /// May be called from any thread. Example: reports of 40 and then 100 set the bar to 40,
        /// then 100, and lower the counter once.
        /// </summary>
        public void OperationServiceProgressCallBack(ServiceProgressEventArgs pbea)
        {
            // A value of 100 or more marks one operation as finished.
            if (pbea.ProgressValue >= 100)
            {
                this._numberOfOperations--;
            }
            this._setProgressBarValue(this._OperationProgressBar, pbea.ProgressValue);
        }

        /// <summary>
        /// The bar keeps its default 0 to 100 range. Setting Value outside that range throws
        /// ArgumentOutOfRangeException, so callers must stay within it.
        /// </summary>
        private void _setProgressBarValue(ProgressBar pBar, int Val)
        {
            // The bar belongs to the form's UI thread, so invoking through the form reaches the
            // same thread.
            if (pBar.InvokeRequired)
            {
                setProgressBarValueCallback method = new setProgressBarValueCallback(this._setProgressBarValue);
                // Invoke blocks the reporting thread until the UI thread has set the value.
                base.Invoke(method, new object[] { pBar, Val });
            }
            else
            {
                pBar.Value = Val;
            }
        }

        /// <summary>
        /// These delegates match the signatures of _closeForm and _setProgressBarValue, so Invoke
        /// can call those methods back on the UI thread.
        /// </summary>
        private delegate void closeFormCallback();

        private delegate void setProgressBarValueCallback(ProgressBar pBar, int Val);
    }
}
