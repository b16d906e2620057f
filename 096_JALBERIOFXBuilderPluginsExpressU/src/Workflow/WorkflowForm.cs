/*
 * A fixed-size dialog that hosts one step control at a time in pnlStep. The workflow drives it
 * through the container calls: showing a step, toggling Back and Finish, enabling Next, and
 * reporting progress. Next and Finish both raise the Next event, and Back raises Previous.
 * ShowWorkflow blocks in ShowDialog until the window closes. The window closes either through the
 * explicit IWorkflowContainer.Close, which sets Finished and DialogResult.OK, or through Cancel,
 * which leaves Finished false. After ShowWorkflow returns, Finished tells the two apart.
 */
using System;
using System.Windows.Forms;
using JALBERIO.FXBuilder.Plugins.Express.Server;
using JALBERIO.Utilities.Workflows;

namespace JALBERIO.FXBuilder.Plugins.Express.UI.Workflow
{
    /// <summary>
    /// The wizard window: shows the current step with Back, Next, Finish and Cancel.
    /// </summary>
    public class WorkflowForm : Form, IWorkflowContainer<ExpressContext>, IContextActionView
    {
        public event EventHandler<WorkflowEventsArgs<ExpressContext>> Next;
        public event EventHandler<WorkflowEventsArgs<ExpressContext>> Previous;

        /// <summary>
        /// Set only by the explicit container Close; a Cancel or window close leaves it false.
        /// </summary>
        private bool m_Finished;

        private Panel pnlStep;
        private Label lblTitle;
        private ProgressBar pbAction;
        private Button btnBack;
        private Button btnNext;
        private Button btnFinish;
        private Button btnCancel;

        public WorkflowForm()
        {
            InitializeComponent();
        }

        /// <summary>
        /// True once the last step was committed and the workflow closed the window.
        /// </summary>
        public bool Finished
        {
            get { return m_Finished; }
        }

        public void HideStep()
        {
            // Removes the step from the panel without disposing it, so the same step control can
            // be shown again later.
            pnlStep.Controls.Clear();
        }

        public void ShowWorkflow()
        {
            ShowDialog();
        }

        public void ShowStep(IStep<ExpressContext> data)
        {
            // Every step must be a Control; any other IStep implementation throws
            // InvalidCastException here.
            Control step = (Control)data;
            step.Dock = DockStyle.Fill;
            pnlStep.Controls.Clear();
            pnlStep.Controls.Add(step);
            lblTitle.Text = data.Title;
        }

        public void ShowHideBackButton(bool show)
        {
            btnBack.Visible = show;
        }

        /// <summary>
        /// Exactly one of Finish and Next is visible at a time.
        /// </summary>
        public void ShowHideFinishButton(bool show)
        {
            btnFinish.Visible = show;
            btnNext.Visible = !show;
        }

        public void ShowWorkflowProgress(int step, int totalSteps)
        {
            // For example, step 2 of 4 sets the caption to "Express wizard - step 2 of 4".
            Text = string.Format("Express wizard - step {0} of {1}", step, totalSteps);
        }

        public void ShowActionProgress(bool visible, int percentage)
        {
            pbAction.Visible = visible;
            // Clamped to the bar's default 0 to 100 range, so 130 shows 100 and -5 shows 0 instead
            // of throwing.
            pbAction.Value = Math.Max(0, Math.Min(100, percentage));
        }

        void IWorkflowContainer<ExpressContext>.Close()
        {
            m_Finished = true;
            DialogResult = DialogResult.OK;
            // The unqualified call resolves to Form.Close, not back to this explicit
            // implementation.
            Close();
        }

        public void EnableNext(bool p)
        {
            btnNext.Enabled = p;
            // Both buttons follow the same flag because only one of them is visible.
            btnFinish.Enabled = p;
        }

        public void ShowWaitDialog()
        {
            Cursor = Cursors.WaitCursor;
        }

        public void HideWaitDialog()
        {
            Cursor = Cursors.Default;
        }

        private void btnNext_Click(object sender, EventArgs e)
        {
            // Finish is wired to this same handler, so the last step is committed through the Next
            // event too.
            if (Next != null) Next(this, new WorkflowEventsArgs<ExpressContext>());
        }

        private void btnBack_Click(object sender, EventArgs e)
        {
            if (Previous != null) Previous(this, new WorkflowEventsArgs<ExpressContext>());
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            // Leaves m_Finished false, so Finished reports the wizard as not completed.
            DialogResult = DialogResult.Cancel;
            Close();
        }

        /// <summary>
        /// Only pnlStep is anchored on all sides; the other controls keep fixed positions in the
        /// non-resizable dialog.
        /// </summary>
        private void InitializeComponent()
        {
            this.pnlStep = new System.Windows.Forms.Panel();
            this.lblTitle = new System.Windows.Forms.Label();
            this.pbAction = new System.Windows.Forms.ProgressBar();
            this.btnBack = new System.Windows.Forms.Button();
            this.btnNext = new System.Windows.Forms.Button();
            this.btnFinish = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.SuspendLayout();
            this.lblTitle.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Bold);
            this.lblTitle.Location = new System.Drawing.Point(12, 9);
            this.lblTitle.Name = "lblTitle";
            this.lblTitle.Size = new System.Drawing.Size(600, 24);
            this.pnlStep.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.pnlStep.Location = new System.Drawing.Point(12, 40);
            this.pnlStep.Name = "pnlStep";
            this.pnlStep.Size = new System.Drawing.Size(760, 420);
            this.pbAction.Location = new System.Drawing.Point(12, 472);
            this.pbAction.Name = "pbAction";
            this.pbAction.Size = new System.Drawing.Size(300, 20);
            this.pbAction.Visible = false;
            this.btnBack.Location = new System.Drawing.Point(410, 470);
            this.btnBack.Name = "btnBack";
            this.btnBack.Size = new System.Drawing.Size(86, 26);
            this.btnBack.Text = "< &Back";
            this.btnBack.Click += new System.EventHandler(this.btnBack_Click);
            this.btnNext.Location = new System.Drawing.Point(502, 470);
            this.btnNext.Name = "btnNext";
            this.btnNext.Size = new System.Drawing.Size(86, 26);
            this.btnNext.Text = "&Next >";
            this.btnNext.Click += new System.EventHandler(this.btnNext_Click);
            this.btnFinish.Location = new System.Drawing.Point(594, 470);
            this.btnFinish.Name = "btnFinish";
            this.btnFinish.Size = new System.Drawing.Size(86, 26);
            this.btnFinish.Text = "&Finish";
            this.btnFinish.Click += new System.EventHandler(this.btnNext_Click);
            this.btnCancel.Location = new System.Drawing.Point(686, 470);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(86, 26);
            this.btnCancel.Text = "&Cancel";
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            this.ClientSize = new System.Drawing.Size(784, 506);
            this.Controls.Add(this.lblTitle);
            this.Controls.Add(this.pnlStep);
            this.Controls.Add(this.pbAction);
            this.Controls.Add(this.btnBack);
            this.Controls.Add(this.btnNext);
            this.Controls.Add(this.btnFinish);
            this.Controls.Add(this.btnCancel);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "WorkflowForm";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Express wizard";
            this.ResumeLayout(false);
        }
    }
}
