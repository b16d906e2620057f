/*
 * A WinForms user control that edits one folder's display settings: its heading, whether it is
 * linked to a menu and under which name, the account level, the enabling condition and a checklist
 * of inactive buttons. The host calls SetContents first to fill the condition list, account levels
 * and button checklist; after that, the properties and Set* methods read or write the selections
 * and show, hide, enable or disable each section. User edits are passed on as StatusChanged,
 * EnabledConditionChanged, AccountLevelChanged, ButtonSelected and ButtonUnSelected events.
 * Between BeginInit and EndInit, mInitMode blocks all five so the host can load values without
 * getting change notifications.
 */
using System;
using System.Linq;
using System.Windows.Forms;
using JALBERIO.Common.Collections;
using JALBERIO.Common.Displays.Accounts;
using JALBERIO.Common.Displays.Buttons;
using JALBERIO.Common.Displays.Folders;
using JALBERIO.Common.Displays;
using System.ComponentModel;

namespace JALBERIO.FX.Displays.UI.Controls
{
    public partial class FolderEditor : UserControl, IFolderEditor, IEditor, ISupportInitialize, IContentReplace
    {
        #region Private members

        /// <summary>
        /// Kept so that RefreshConditions can rebuild the combo box. It stays null until
        /// SetContents assigns it, so SetContents must run before RefreshConditions.
        /// </summary>
        private GenericSet<IEnableCondition> mEnablingConditions;
        /// <summary>
        /// Kept so that SyncronizeAccountLevels can apply the same set to the combo box again.
        /// </summary>
        private GenericSet<ILevel> mAccountLevels;

        /// <summary>
        /// Holds the banner made by ShowBanner. It is null when no banner is shown, which lets
        /// HideBanner ignore repeated calls.
        /// </summary>
        private ContentPresenter mContentPresenter = null;
        /// <summary>
        /// True between BeginInit and EndInit. While it is set, every event raiser and handler
        /// below returns without notifying subscribers.
        /// </summary>
        bool mInitMode = false;
        #endregion

        #region Ctor

        public FolderEditor()
        {
            InitializeComponent();
            // These bindings copy the checkbox's Checked value into Enabled, so the menu name box
            // and its label are greyed out whenever the folder is not linked to a menu.
            txtMenuName.DataBindings.Add("Enabled", chkShowOnMenu, "Checked");
            lblFolderNameOnMenu.DataBindings.Add("Enabled", chkShowOnMenu, "Checked");
        }

        #endregion

        #region Events

        #region ButtonSelected
        [Category("Custom")]
        public event EventHandler<ButtonSelectionEventArgs> ButtonSelected;
        #endregion

        #region ButtonUnSelected
        [Category("Custom")]
        public event EventHandler<ButtonSelectionEventArgs> ButtonUnSelected;
        #endregion

        #region StatusChanged
        [Category("Custom")]
        public event EventHandler StatusChanged;
        #endregion

        #region EnabledConditionChanged
        [Category("Custom")]
        public event EventHandler EnabledConditionChanged;
        #endregion

        #region AccountLevelChanged
        [Category("Custom")]
        public event EventHandler AccountLevelChanged;
        #endregion

        #endregion

        #region Public methods

        #region SetContents

        /// <summary>
        /// Fills the condition list through RefreshConditions. On a first call nothing is selected
        /// yet, so entry 0, "Not Required", gets selected. It then passes the account levels on,
        /// and clears and refills the button checklist in set order with nothing checked. It hides
        /// the checklist at the end, so the caller has to call SetInactiveButtonsVisible(true) to
        /// show it.
        /// </summary>
        public void SetContents(GenericSet<IEnableCondition> conditions, GenericSet<ILevel> accountLevels,
                                GenericSet<IButton> buttons, ICharactersInfo charactersInfo, int folderMenuNameMaxLength)
        {
            txtMenuName.CharactersController = charactersInfo;
            txtMenuName.MaxLength = folderMenuNameMaxLength;
            // Conditions
            mEnablingConditions = conditions;
            cboConditions.DisplayMember = "Name";
            RefreshConditions();

            // Account levels
            mAccountLevels = accountLevels;
            cboAccountLevel.SetLevels(accountLevels);

            // Inactive buttons
            clbInactiveButtons.Items.Clear();
            foreach (IButton button in buttons)
                clbInactiveButtons.Items.Add(button);

            SetInactiveButtonsVisible(false);
        }

        #endregion

        #region FolderName

        public string FolderName
        {
            get { return lblFolderName.Text; }
            set { lblFolderName.Text = value; }
        }

        #endregion

        #region LinkToMenu

        public bool LinkToMenu
        {
            get { return chkShowOnMenu.Checked; }
            set { chkShowOnMenu.Checked = value; }
        }
        #endregion

        #region AccountLevel
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public ILevel AccountLevel
        {
            get { return cboAccountLevel.SelectedAccountLevel; }
            set { cboAccountLevel.SelectedAccountLevel = value; }
        }
        #endregion

        #region EnableCondition

        /// <summary>
        /// The "Not Required" entry is a string, not an IEnableCondition, so selecting it makes the
        /// getter return null. Setting null selects index 0, which is that same entry, so null
        /// round-trips as "Not Required".
        /// </summary>
        public IEnableCondition EnableCondition
        {
            get { return cboConditions.SelectedItem as IEnableCondition; }
            set
            {
                if (value != null)
                    cboConditions.SelectedItem = value;
                else
                {
                    // If empty, select the first item
                    if (cboConditions.Items.Count > 0)
                        cboConditions.SelectedItem = cboConditions.Items[0];
                    else
                        cboConditions.SelectedItem = null;
                }
            }
        }
        #endregion

        #region FolderMenuName

        public string FolderMenuName
        {
            get { return txtMenuName.Text; }
            set { txtMenuName.Text = value; }
        }

        #endregion

        #region SetLinkToMenuEnabled

        /// <summary>
        /// These assignments set the state at the moment of the call. The constructor's bindings
        /// still copy Checked into the label and text box the next time Checked changes.
        /// </summary>
        public void SetLinkToMenuEnabled(bool enabled)
        {
            chkShowOnMenu.Enabled = enabled;
            lblFolderNameOnMenu.Enabled = enabled && chkShowOnMenu.Checked;
            txtMenuName.Enabled = enabled && chkShowOnMenu.Checked;
        }
        #endregion

        #region SetInactiveButtonsVisible

        public void SetInactiveButtonsVisible(bool state)
        {
            clbInactiveButtons.Visible = state;
            lblInactiveButtons.Visible = state;
            btnSelectAll.Visible = state;
            btnSelectNone.Visible = state;
        }
        #endregion

        #region SetAccountLevelEnabled

        public void SetAccountLevelEnabled(bool enabled)
        {
            lblPwdLevel.Enabled = enabled;
            cboAccountLevel.Enabled = enabled;
        }
        #endregion

        #region SetAccountLevelVisible

        public void SetAccountLevelVisible(bool enabled)
        {
            lblPwdLevel.Visible = enabled;
            cboAccountLevel.Visible = enabled;
        }
        #endregion

        #region SetEnablingConditionEnabled

        /// <summary>
        /// Only shows or hides the condition label and combo box. Whether they are enabled is set
        /// by RefreshConditions, based on whether any conditions exist.
        /// </summary>
        public void SetEnablingConditionEnabled(bool enabled)
        {
            lblEnablingCondition.Visible = enabled;
            cboConditions.Visible = enabled;
        }
        #endregion

        #region ValidateFolderMenuName

        /// <summary>
        /// The state argument is the caller's validity verdict. An error is stored only when the
        /// folder is linked and state is false; an unlinked folder always has its error cleared.
        /// Example: Checked true and state false stores the message, and HasErrors then returns
        /// true.
        /// </summary>
        public void ValidateFolderMenuName(bool state)
        {
            string error = null;
            if (chkShowOnMenu.Checked)
                error = state ? null : "Folder menu name is not valid, please correct.";
            else error = null;
            errProvider.SetError(txtMenuName, error);
        }
        #endregion

        #region RefreshConditions

        /// <summary>
        /// Saves the current selection, rebuilds the list as "Not Required" followed by each
        /// condition, then puts the selection back through the EnableCondition setter. When the set
        /// is empty, only "Not Required" remains and the combo box and label are disabled.
        /// BeginUpdate and EndUpdate put the rebuild inside one redraw.
        /// </summary>
        public void RefreshConditions()
        {
            IEnableCondition condition = EnableCondition;
            cboConditions.BeginUpdate();
            cboConditions.Items.Clear();
            cboConditions.Items.Add("Not Required");
            foreach (IEnableCondition ec in mEnablingConditions)
                cboConditions.Items.Add(ec);
            cboConditions.Enabled = mEnablingConditions.Count > 0;
            lblEnablingCondition.Enabled = cboConditions.Enabled;
            EnableCondition = condition;
            cboConditions.EndUpdate(); 
        }
        #endregion

        #region SyncronizeAccountLevels

        /// <summary>
        /// Pushes the set stored by SetContents to the combo box again, for use after that set's
        /// contents have changed.
        /// </summary>
        public void SyncronizeAccountLevels()
        {
            cboAccountLevel.SetLevels(mAccountLevels);
        }
        #endregion

        #region HasErrors

        /// <summary>
        /// True only while ValidateFolderMenuName has stored a message for the menu name box.
        /// </summary>
        public bool HasErrors
        {
            get { return errProvider.GetError(txtMenuName) != ""; }
        }
        #endregion

        #region SetMenuNameVisible

        public void SetMenuNameVisible(bool visible)
        {
            lblFolderNameOnMenu.Visible = visible;
            txtMenuName.Visible = visible;
            chkShowOnMenu.Visible = visible;
        }
        #endregion

        #region ShowBanner

        /// <summary>
        /// Wraps this control in a new ContentPresenter and keeps the reference so that HideBanner
        /// can hide it.
        /// </summary>
        public void ShowBanner()
        {
            mContentPresenter = new ContentPresenter(this);
            mContentPresenter.Show();
        }
        #endregion

        #region HideBanner

        public void HideBanner()
        {
            if (mContentPresenter != null)
            {
                mContentPresenter.Hide();
                mContentPresenter = null;
            }
        }
        #endregion

        #region ISupportInitialize implementation
        public void BeginInit()
        {
            mInitMode = true;
        }

        public void EndInit()
        {
            mInitMode = false;
        }

        #endregion

        /// <summary>
        /// Explicit IEditor members that pass straight through to the control's own Visible and
        /// Enabled.
        /// </summary>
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

        #region Events raisers

        /// <summary>
        /// Raises StatusChanged only when something is subscribed and the control is not in init
        /// mode.
        /// </summary>
        private void RaiseUpdate()
        {
            if (StatusChanged != null && !mInitMode)
                StatusChanged(this, EventArgs.Empty);
        }
        #endregion

        #region Events handlers

        #region HandleStatusUpdate
        /// <summary>
        /// The designer wires this to the checkbox's CheckedChanged and the menu name's
        /// TextChanged, so linking or typing a name raises StatusChanged.
        /// </summary>
        private void HandleStatusUpdate(object sender, EventArgs e)
        {
            RaiseUpdate();
        }
        #endregion

        #region clbInactiveButtons_ItemCheck
        /// <summary>
        /// ItemCheck fires before the item's state changes, so the new state is read from
        /// e.NewValue. Checked raises ButtonSelected, Unchecked raises ButtonUnSelected, and
        /// Indeterminate raises neither. It also fires for SetItemChecked calls, so SetButtonsState
        /// and SetInactiveButtons raise these events too unless the control is in init mode.
        /// </summary>
        private void clbInactiveButtons_ItemCheck(object sender, ItemCheckEventArgs e)
        {
            if (mInitMode)
                return;
            IButton button = clbInactiveButtons.Items[e.Index] as IButton;
            ButtonSelectionEventArgs arg = new ButtonSelectionEventArgs(button);
            if (e.NewValue == CheckState.Checked && ButtonSelected != null)
                ButtonSelected(this, arg);
            if (e.NewValue == CheckState.Unchecked && ButtonUnSelected != null)
                ButtonUnSelected(this, arg);
        }
        #endregion

        #region btnSelectAll_Click
        private void btnSelectAll_Click(object sender, EventArgs e)
        {
            SetButtonsState(true);
        }
        #endregion

        #region btnSelectNone_Click
        private void btnSelectNone_Click(object sender, EventArgs e)
        {
            SetButtonsState(false);
        }
        #endregion

        #region SetButtonsState
        /// <summary>
        /// Checks or unchecks every item in the list; the events are raised through
        /// clbInactiveButtons_ItemCheck.
        /// </summary>
        private void SetButtonsState(bool selected)
        {
            for (int i = 0; i < clbInactiveButtons.Items.Count; i++)
                clbInactiveButtons.SetItemChecked(i, selected);
        }
        #endregion

        #region SetInactiveButtons
        /// <summary>
        /// Checks each listed button that is in the given set and unchecks the rest. Buttons in the
        /// set that are not in the list are ignored, and no items are added or removed.
        /// </summary>
        public void SetInactiveButtons(GenericSet<IButton> inactiveButtons)
        {
            if (inactiveButtons == null)
                throw new ArgumentNullException("buttons", "Parameter cannot be null.");
            for (int i = 0; i < clbInactiveButtons.Items.Count; i++)
            {
                IButton item = clbInactiveButtons.Items[i] as IButton;
                clbInactiveButtons.SetItemChecked(i, inactiveButtons.Contains(item));
            }
        }
        #endregion

        #region cboConditions_SelectedValueChanged
        /// <summary>
        /// Forwards selection changes, including those made by RefreshConditions and the
        /// EnableCondition setter, unless the control is in init mode.
        /// </summary>
        private void cboConditions_SelectedValueChanged(object sender, EventArgs e)
        {
            if (EnabledConditionChanged != null && !mInitMode)
            {
                try
                {
                    EnabledConditionChanged(this, EventArgs.Empty);
                }
                finally
                {
                }
            }
        }
        #endregion

        #region cboAccountLevel_AccountLevelChanged
        private void cboAccountLevel_AccountLevelChanged(object sender, EventArgs e)
        {
            OnAccountLevelChanged();
        }
        #endregion

        #region OnAccountLevelChanged
        /// <summary>
        /// Raises AccountLevelChanged to subscribers unless the control is in init mode, the same
        /// rule as the other raisers.
        /// </summary>
        private void OnAccountLevelChanged()
        {
            if (AccountLevelChanged != null && !mInitMode)
            {
                try
                {
                    AccountLevelChanged(this, EventArgs.Empty);
                }
                finally
                {
                }
            }
        }
        #endregion
        #endregion
    }
}
