/*
 * Edits which states an enable condition is bound to. The host supplies the condition, the
 * available states and a maximum count, and the control keeps its own set of selected states in
 * step with the check marks. User clicks go through clbStatus_ItemCheck, which updates that set
 * and raises StatusSelectionChanged; assigning SelectedStatuses rebuilds both the marks and the
 * set, capped at MaxSelectableItems. The browse button raises ConditionSourceChanging so the host
 * can replace the source, and the error shown on the list is set from outside through
 * ValidateStateSelection.
 */
using JALBERIO.Common.Collections;
using JALBERIO.Common.Types;
using JALBERIO.Common.UI;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using D = JALBERIO.Common.Displays;
using F = JALBERIO.Common.Displays.Folders;
#pragma warning disable 1591

namespace JALBERIO.FX.Displays.UI.Controls
{
    /// <summary>
    /// Implements the EnablingConditionEditor class.
    /// This is a UserControl that binds/unbinds EnablingCondition to applicationItems.
    /// </summary>
    public class EnablingConditionEditor : UserControl, IEnablingConditionEditor, IEditor, ISupportInitialize, IContentReplace
    {
        #region Designer Fields

        private IContainer components = null;
        private Label lblSource;
        private Label lblApplicationItemName;
        private CheckedListBox clbStatus;
        private Label lblStatuses;
        private ErrorProvider errProvider;
        private Label lblConditionName;
        private Button btnBrowse;

        #endregion

        #region Events

        public event EventHandler StatusSelectionChanged;

        public event EventHandler<EnableConditionEventArgs> ConditionSourceChanging;

        #endregion

        #region Fields

        /// <summary>
        /// Upper bound used only by the SelectedStatuses setter and the error text; it defaults to
        /// zero, and user clicks are not limited by it.
        /// </summary>
        private int mMaxItems;
        /// <summary>
        /// True between BeginInit and EndInit; while it is set, check changes leave mSelectedStates
        /// untouched and raise no StatusSelectionChanged.
        /// </summary>
        private bool mInitMode;
        private F.IEnableCondition m_condition;
        /// <summary>
        /// The getter hands out this same instance, so callers see later changes made by clicks.
        /// </summary>
        private GenericSet<IState> mSelectedStates = new GenericSet<IState>();
        #endregion

        #region Constructors / De-Constructors

        /// <summary>
        /// Creates a new instance of the EnablingCondition class.
        /// </summary>
        public EnablingConditionEditor()
        {
            InitializeComponent();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #endregion

        #region Component Designer generated code

        private void InitializeComponent()
        {
            this.components = new Container();
            this.lblSource = new Label();
            this.lblApplicationItemName = new Label();
            this.clbStatus = new CheckedListBox();
            this.lblStatuses = new Label();
            this.errProvider = new ErrorProvider(this.components);
            this.lblConditionName = new Label();
            this.btnBrowse = new Button();
            ((ISupportInitialize)(this.errProvider)).BeginInit();
            this.SuspendLayout();
            // 
            // lblSource
            // 
            this.lblSource.AutoSize = true;
            this.lblSource.Location = new Point(14, 51);
            this.lblSource.Name = "lblSource";
            this.lblSource.Size = new Size(40, 13);
            this.lblSource.TabIndex = 4;
            this.lblSource.Text = "Source";
            // 
            // lblApplicationItemName
            // 
            this.lblApplicationItemName.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            this.lblApplicationItemName.BackColor = Color.White;
            this.lblApplicationItemName.BorderStyle = BorderStyle.Fixed3D;
            this.lblApplicationItemName.Enabled = false;
            this.lblApplicationItemName.Location = new Point(17, 67);
            this.lblApplicationItemName.Margin = new Padding(3, 3, 3, 0);
            this.lblApplicationItemName.Name = "lblApplicationItemName";
            this.lblApplicationItemName.Size = new Size(487, 19);
            this.lblApplicationItemName.TabIndex = 5;
            // 
            // clbStatus
            // 
            this.clbStatus.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            this.clbStatus.CheckOnClick = true;
            this.clbStatus.FormattingEnabled = true;
            this.clbStatus.Location = new Point(17, 122);
            this.clbStatus.Margin = new Padding(3, 5, 3, 3);
            this.clbStatus.Name = "clbStatus";
            this.clbStatus.Size = new Size(550, 116);
            this.clbStatus.TabIndex = 6;
            this.clbStatus.ItemCheck += new ItemCheckEventHandler(this.clbStatus_ItemCheck);
            // 
            // lblStatuses
            // 
            this.lblStatuses.AutoSize = true;
            this.lblStatuses.Location = new Point(14, 104);
            this.lblStatuses.Name = "lblStatuses";
            this.lblStatuses.Size = new Size(38, 13);
            this.lblStatuses.TabIndex = 7;
            this.lblStatuses.Text = "&States";
            // 
            // errProvider
            // 
            this.errProvider.ContainerControl = this;
            // 
            // lblConditionName
            // 
            this.lblConditionName.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            this.lblConditionName.Font = new Font("Tahoma", 14F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
            this.lblConditionName.ForeColor = Color.DarkBlue;
            this.lblConditionName.Location = new Point(13, 7);
            this.lblConditionName.Margin = new Padding(3, 7, 3, 0);
            this.lblConditionName.Name = "lblConditionName";
            this.lblConditionName.Size = new Size(539, 23);
            this.lblConditionName.TabIndex = 17;
            this.lblConditionName.Text = "Condition name...";
            this.lblConditionName.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // btnBrowse
            // 
            this.btnBrowse.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            this.btnBrowse.Location = new Point(510, 67);
            this.btnBrowse.Name = "btnBrowse";
            this.btnBrowse.Size = new Size(57, 23);
            this.btnBrowse.TabIndex = 22;
            this.btnBrowse.Text = "...";
            this.btnBrowse.UseVisualStyleBackColor = true;
            this.btnBrowse.Click += new EventHandler(this.btnBrowse_Click);
            // 
            // EnablingConditionEditor
            // 
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.Controls.Add(this.btnBrowse);
            this.Controls.Add(this.lblConditionName);
            this.Controls.Add(this.lblStatuses);
            this.Controls.Add(this.clbStatus);
            this.Controls.Add(this.lblApplicationItemName);
            this.Controls.Add(this.lblSource);
            this.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.Name = "EnablingConditionEditor";
            this.Size = new Size(578, 249);
            ((ISupportInitialize)(this.errProvider)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion

        #region IEnablingConditionEditor Members

        #region Methods

        public void SetEnableCondition(F.IEnableCondition condition)
        {
            m_condition = condition;
        }

        public void SetAvailableStatuses(IStates statusCollection)
        {
            // Replacing the items drops their check marks but leaves mSelectedStates as it was.
            clbStatus.Items.Clear();
            clbStatus.DisplayMember = "CompleteName";
            foreach (IState state in statusCollection)
            {
                clbStatus.Items.Add(state);
            }
        }

        public void ResetContent()
        {
            lblApplicationItemName.Text = null;
            lblConditionName.Text = null;
            clbStatus.Items.Clear();
        }

        public void ValidateStateSelection(bool state)
        {
            // Passing true clears the error, because SetError with null removes it; false shows a
            // message naming the limit, for example "only 3 allowed" when mMaxItems is 3.
            string error = state ? null : string.Format("Maximum number of selected state exceeded, only {0} allowed.", mMaxItems);
            errProvider.SetError(clbStatus, error);
        }

        #endregion

        #region Properties

        public string ConditionName
        {
            get { return lblConditionName.Text; }
            set { lblConditionName.Text = value; }
        }

        public string SourceName
        {
            get { return lblApplicationItemName.Text; }
            set { lblApplicationItemName.Text = value; }
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public GenericSet<IState> SelectedStatuses
        {
            get
            {
                return mSelectedStates;
            }
            set
            {
                // Counts only states actually checked: with mMaxItems of 2 and three matching
                // states in value, the first two in value's order are checked and stored. States
                // not in the list are skipped without counting, and with the default limit of 0
                // nothing is selected.
                int count = 0;
                // Earlier check marks in the list are cleared along with the stored set.
                for (int i = 0; i < clbStatus.Items.Count; i++)
                    clbStatus.SetItemChecked(i, false);
                mSelectedStates.Clear();
                foreach (IState state in value)
                {
                    int index = clbStatus.Items.IndexOf(state);
                    if (index >= 0 && count < mMaxItems)
                    {
                        clbStatus.SetItemChecked(index, true);
                        mSelectedStates.Add(state);
                        count++;
                    }
                }
            }
        }

        public int MaxSelectableItems
        {
            get { return mMaxItems; }
            set { mMaxItems = value; }
        }

        public bool HasErrors
        {
            // ErrorProvider.GetError returns an empty string when no error is set, so this is true
            // only after ValidateStateSelection(false).
            get { return errProvider.GetError(clbStatus) != ""; }
        }

        #endregion

        #endregion

        #region IEditor Members

        bool IEditor.Visible
        {
            get { return this.Visible; }
            set { this.Visible = value; }
        }

        bool IEditor.Enabled
        {
            get { return this.Enabled; }
            set { this.Enabled = value; }
        }

        #endregion

        #region IContentReplace Members

        private ContentPresenter mContentPresenter;

        public void ShowBanner()
        {
            // Each call makes a new ContentPresenter over this control; HideBanner hides and drops
            // it, and does nothing when none is held.
            this.mContentPresenter = new ContentPresenter(this);
            this.mContentPresenter.Show();
        }

        public void HideBanner()
        {
            if (this.mContentPresenter != null)
            {
                this.mContentPresenter.Hide();
                this.mContentPresenter = null;
            }
        }

        #endregion

        #region ISupportInitialize Members

        public void BeginInit()
        {
            mInitMode = true;
        }

        public void EndInit()
        {
            mInitMode = false;
        }

        #endregion

        #region Event Handlers

        private void clbStatus_ItemCheck(object sender, ItemCheckEventArgs e)
        {
            if (!mInitMode)
            {
                // ItemCheck fires before the list updates itself, so e.NewValue decides whether
                // the state is added or removed; the Contains tests keep the set free of
                // duplicates.
                IState state = clbStatus.Items[e.Index] as IState;
                if (e.NewValue == CheckState.Checked && !mSelectedStates.Contains(state))
                    mSelectedStates.Add(state);
                if (e.NewValue == CheckState.Unchecked && mSelectedStates.Contains(state))
                    mSelectedStates.Remove(state);
                // Raised for each check change outside init mode, including changes made by the
                // SelectedStatuses setter.
                if (StatusSelectionChanged != null)
                    StatusSelectionChanged(this, EventArgs.Empty);
            }
        }

        private void btnBrowse_Click(object sender, EventArgs e)
        {
            if (ConditionSourceChanging != null)
            {
                // Reads m_condition.Name, so SetEnableCondition must be called before the button
                // is clicked while a handler is attached.
                ConditionSourceChanging(this, new EnableConditionEventArgs(CommandType.Replace, m_condition, m_condition.Name));
            }
        }

        #endregion
    }
}
#pragma warning restore 1591
