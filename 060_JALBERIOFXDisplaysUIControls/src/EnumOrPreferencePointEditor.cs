/*
 * Edits one data point that is either an IEnumDataPoint or an IPreferenceDataPoint, with its
 * label, read-only flag, password level and state texts. OnShowDialog fetches the point from
 * Point.DataPoint into mPoint, InitializeView fills the controls according to the point's kind,
 * and only then is the dialog shown. Changes stay in the controls and the states editor until OK,
 * which applies the editor's changes and writes the label and level back, plus the read-only flag
 * for enum points. The OK state follows the states editor's error status.
 */
using System;
using System.Windows.Forms;
using JALBERIO.Common.Displays.Points;
using JALBERIO.Common.UI;
using JALBERIO.Common.Utilities;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Items;
using JALBERIO.Common.Types;
using JALBERIO.Common.Resources;

namespace JALBERIO.FX.Displays.UI.Controls
{
    /// <summary>
    /// Controls that permits to edit a point of type IEnumDataPoint or IPreferenceDataPoint
    /// The edited states are the one referenced by the point. The user is able to change the state test and the transparency
    /// </summary>
    public class EnumOrPreferencePointEditor : PointEditor
    {
        /// <summary>
        /// Public ctor
        /// </summary>
        public EnumOrPreferencePointEditor()
            : base()
        {
            // Only creates and lays out the controls; their contents are filled by InitializeView
            // each time the dialog is shown.
            this.InitializeComponent();
        }
       
        /// <summary>
        /// True only when the display supports passwords and the application has at least one
        /// account; zero accounts disables level selection.
        /// </summary>
        protected bool AccountsLevelEnabled
        {   get
            {   return Display.SupportsPasswords && Application.Accounts.Count > 0;
            }
        }

        /// <summary>
        /// Callback for dialog showing
        /// </summary>
        /// <returns>The result code of the dialog.</returns>
        protected override DialogResult OnShowDialog()
        {
            // Get the point
            mPoint = Point.DataPoint;

            // Update view
            this.InitializeView();

            // Show dialog
            return base.OnShowDialog();
        }

        /// <summary>
        /// Initialize the view
        /// </summary>
        private void InitializeView()
        {
            // Set text controller
            txtPointName.CharactersController = this.Display.CharactersInfo;
            // The name box is limited to the display's maximum string length and to its characters
            // info.
            txtPointName.MaxLength = this.Display.MaxStringLength;
            // The read-only box can be changed only for display-writable points; the cast requires
            // mPoint to implement IDataPoint.
            chkReadOnly.Enabled = ((IDataPoint)mPoint).IsDisplayWritable;
            // Subscribed before Checked is set from the point below, so that assignment also runs
            // chkReadOnly_CheckedChanged.
            chkReadOnly.CheckedChanged += new EventHandler(this.chkReadOnly_CheckedChanged);

            // Setup level combo box
            cboAccountLevels.SetLevels(Application.AvailablePasswordLevels);
            cboAccountLevels.Enabled = AccountsLevelEnabled && ((IDataPoint)mPoint).IsDisplayWritable;
            lblAccountsLevel.Enabled = AccountsLevelEnabled;

            // Hide the "account level" combo box if the display has no "passwords" support
            cboAccountLevels.Visible = this.Display.SupportsPasswords;
            // Visibility depends only on password support, while enabling also needs accounts, so
            // a display with passwords but no accounts shows the level controls disabled.
            lblAccountsLevel.Visible = this.Display.SupportsPasswords;

            // Fill in the data
            if (mPoint is IEnumDataPoint)
            {
                // Get the edited states
                IEnumDataPoint point = (IEnumDataPoint)mPoint;

                // Set the title
                Text = "Edit enumerated point";

                // Set the point name
                txtPointName.Text = point.PointLabel;

                // Set r/o mode
                chkReadOnly.Checked = point.ReadOnly;

                // Set the account level
                cboAccountLevels.SelectedAccountLevel = point.PasswordLevel;
                // A read-only enum point keeps its level shown but not editable.
                cboAccountLevels.Enabled = cboAccountLevels.Enabled && !chkReadOnly.Checked; 
                
                // Move the edited states into their container
                IEnumType type = point.ReferencedItem != null ? (IEnumType)point.ReferencedItem.Type : null;
                // A type override on the referenced item takes precedence over its type; with no
                // referenced item the states editor receives a null type.
                if (point.ReferencedItem != null &&
                    point.ReferencedItem.TypeOverride != null)
                {
                    type = (IEnumType)point.ReferencedItem.TypeOverride;
                }

                IDisplay disp =this.Display;
                int maxSize = disp.PointsInfo.MaxValueLength;
                // The enum statuses are edited with the resolved enum type and the display's
                // maximum value length.
                statesEditor.SetContent(point.EnumStatuses, type, false, this.Display.CharactersInfo, maxSize);
            }
            else if (mPoint is IPreferenceDataPoint)
            {

                // Get the preference
                IPreferenceDataPoint point = (IPreferenceDataPoint)mPoint;

                // Set the title
                Text = "Edit preference point";

                // Set the point name
                txtPointName.Text = point.PointLabel;

                // Hide readonly and account level editor for preference
                chkReadOnly.Visible = false;
                // Preference points hide the read-only box and the select-all and select-none
                // links, but the account level is still loaded.
                btnSelectAll.Visible = false;
                btnSelectNone.Visible = false;
                cboAccountLevels.SelectedAccountLevel = point.PasswordLevel;
                
                // Move the edited states into their container
                // Language preference are storing the text in an array of object;
                // index 0 represent the reference language which will be the only one visible in the datagrid for the transparency column
                if (!(mPoint is ILanguagePreferenceDataPoint))
                {
                    // Language preference points also implement IPreferenceDataPoint, so they are
                    // told apart inside this branch; other preferences get their referenced item
                    // without a language list.
                    IPreference pref = point.ReferencedItem;
                    statesEditor.SetContent(point.RenamedStatuses, pref, true, this.Display.CharactersInfo, this.Display.PointsInfo.MaxValueLength);
                }
                else 
                { 
                    ILanguagePreferenceDataPoint lp = (ILanguagePreferenceDataPoint)mPoint;
                    // Language preferences additionally pass the application's languages to the
                    // states editor.
                    statesEditor.SetContent(lp.RenamedStatuses, lp.ReferencedItem, true, this.Display.CharactersInfo, this.Display.PointsInfo.MaxValueLength, Application.Languages);
                }
            }
        }

        /// <summary>
        /// Callback for r/o checkbox value changed
        /// </summary>  
        /// <param name="sender">The event sender.</param>
        /// <param name="e">The event arguments.</param>
        private void chkReadOnly_CheckedChanged(object sender, EventArgs e)
        {
            // Re-evaluated on every toggle, including the one made from code while the view is
            // filled.
            cboAccountLevels.Enabled = AccountsLevelEnabled && !chkReadOnly.Checked;      
        }

        /// <summary>
        /// Callback for state editor changes
        /// </summary>
        /// <param name="sender">The event sender.</param>
        /// <param name="e">The event arguments.</param>
        void statesEditor_StatusChanged(object sender, EventArgs e)
        {
            // Any change in the states editor re-validates the dialog.
            this.CheckConsistence();
        }

        private void CheckConsistence()
        {
            // Skipped while initializing; otherwise the OK state equals the states editor having
            // no errors, because the name check is always true.
            if (this.IsInitializing == false)
            {
                // Is the test field valid?
                bool fValid = true;

                // Is the rename field valid
                bool fRenameValid = !this.statesEditor.HasErrors;

                // Update ok buttonstate
                base.IsValid = fValid && fRenameValid;
            }
        }

        /// <summary>
        /// Callback for text box text changed
        /// </summary>
        /// <param name="sender">The event sender.</param>
        /// <param name="e">The event arguments.</param>
        private void txtPointName_TextChanged(object sender, EventArgs e)
        {
            if (this.IsInitializing == false)
            {
                this.CheckConsistence();

                // Any edit of the name clears the error shown on the name box.
                errProvider.SetError(txtPointName, null);
            }
        }
        
        /// <summary>
        /// Callback for ok button click
        /// </summary>
        /// <param name="sender">The event sender.</param>
        /// <param name="e">The event arguments.</param>
        private void btnOk_Click(object sender, EventArgs e)
        {
            // Apply pending changes
            this.statesEditor.ApplyChanges();

            // Update point
            if (mPoint is IEnumDataPoint)
            {
                // Get the point
                IEnumDataPoint point = mPoint as IEnumDataPoint;

                // Set point name
                point.PointLabel = this.txtPointName.Text;

                // Set readonly
                point.ReadOnly = this.chkReadOnly.Checked;

                // Set the account level
                point.PasswordLevel = this.cboAccountLevels.SelectedAccountLevel;
            }
            else
            {
                // Get the preference
                IPreferenceDataPoint point = mPoint as IPreferenceDataPoint;

                // Set point name
                point.PointLabel = this.txtPointName.Text;

                // set the account level
                point.PasswordLevel = this.cboAccountLevels.SelectedAccountLevel;
            }
        }

        void btnSelectAll_Click(object sender, EventArgs e)
        {
            // Selection is delegated entirely to the states editor.
            statesEditor.SelectAll();
        }

        void bntSelectNone_Click(object sender, EventArgs e)
        {
            statesEditor.UnselectAll();
        }

        #region IDisposable Members

        /// <summary>
        /// Cleanup resources
        /// </summary>
        /// <param name="disposing"></param>
        protected override void Dispose(bool disposing)
        {
            // The designer container is disposed only on explicit disposal; base disposal always
            // runs.
            if (disposing && (components != null))
            {
                components.Dispose();
            }

            base.Dispose(disposing);
        }

        #endregion

        #region Windows Form Designer generated code

        /// <summary>
        /// Initialize the component
        /// </summary>
        private void InitializeComponent()
        {
            this.statesEditor = new JALBERIO.FX.Displays.UI.Controls.EnumStatesEditor();
            this.label1 = new System.Windows.Forms.Label();
            this.lblAccountsLevel = new System.Windows.Forms.Label();
            this.cboAccountLevels = new JALBERIO.FX.Displays.UI.Controls.AccountLevelsComboBox();
            this.chkReadOnly = new System.Windows.Forms.CheckBox();
            this.txtPointName = new JALBERIO.FX.Displays.UI.Controls.DisplayTextbox();
            this.btnSelectAll = new System.Windows.Forms.LinkLabel();
            this.btnSelectNone = new System.Windows.Forms.LinkLabel();
            ((System.ComponentModel.ISupportInitialize)(this.errProvider)).BeginInit();
            this.SuspendLayout();
            // 
            // btnOk
            // 
            this.btnOk.Enabled = true;
            this.btnOk.Location = new System.Drawing.Point(325, 389);
            this.btnOk.TabIndex = 8;
            this.btnOk.Click += new System.EventHandler(this.btnOk_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.Location = new System.Drawing.Point(406, 389);
            this.btnCancel.TabIndex = 9;
            // 
            // statesEditor
            // 
            this.statesEditor.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.statesEditor.Location = new System.Drawing.Point(12, 118);
            this.statesEditor.Name = "statesEditor";
            this.statesEditor.Size = new System.Drawing.Size(488, 265);
            this.statesEditor.TabIndex = 5;
            this.statesEditor.StatusChanged += new System.EventHandler(this.statesEditor_StatusChanged);
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(10, 8);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(61, 13);
            this.label1.TabIndex = 0;
            this.label1.Text = "Point &Name";
            // 
            // lblAccountsLevel
            // 
            this.lblAccountsLevel.AutoSize = true;
            this.lblAccountsLevel.Location = new System.Drawing.Point(10, 50);
            this.lblAccountsLevel.Name = "lblAccountsLevel";
            this.lblAccountsLevel.Size = new System.Drawing.Size(71, 13);
            this.lblAccountsLevel.TabIndex = 2;
            this.lblAccountsLevel.Text = "&Account level";
            // 
            // cboAccountLevels
            // 
            this.cboAccountLevels.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboAccountLevels.FormattingEnabled = true;
            this.cboAccountLevels.Location = new System.Drawing.Point(12, 68);
            this.cboAccountLevels.Margin = new System.Windows.Forms.Padding(3, 5, 3, 3);
            this.cboAccountLevels.Name = "cboAccountLevels";
            this.cboAccountLevels.Size = new System.Drawing.Size(471, 21);
            this.cboAccountLevels.TabIndex = 3;
            // 
            // chkReadOnly
            // 
            this.chkReadOnly.AutoSize = true;
            this.chkReadOnly.Location = new System.Drawing.Point(12, 95);
            this.chkReadOnly.Name = "chkReadOnly";
            this.chkReadOnly.Size = new System.Drawing.Size(74, 17);
            this.chkReadOnly.TabIndex = 4;
            this.chkReadOnly.Text = "Read only";
            this.chkReadOnly.UseVisualStyleBackColor = true;
            // 
            // txtPointName
            // 
            this.txtPointName.CharactersController = null;
            this.txtPointName.EditingControlDataGridView = null;
            this.txtPointName.EditingControlFormattedValue = "";
            this.txtPointName.EditingControlRowIndex = 0;
            this.txtPointName.EditingControlValueChanged = false;
            this.txtPointName.Location = new System.Drawing.Point(13, 26);
            this.txtPointName.Margin = new System.Windows.Forms.Padding(3, 5, 3, 3);
            this.txtPointName.Name = "txtPointName";
            this.txtPointName.ShowError = true;
            this.txtPointName.Size = new System.Drawing.Size(470, 21);
            this.txtPointName.TabIndex = 1;
            this.txtPointName.TextChanged += new System.EventHandler(this.txtPointName_TextChanged);
            // 
            // btnSelectAll
            // 
            this.btnSelectAll.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnSelectAll.AutoSize = true;
            this.btnSelectAll.Location = new System.Drawing.Point(12, 394);
            this.btnSelectAll.Name = "btnSelectAll";
            this.btnSelectAll.Size = new System.Drawing.Size(49, 13);
            this.btnSelectAll.TabIndex = 6;
            this.btnSelectAll.TabStop = true;
            this.btnSelectAll.Text = "Select all";
            this.btnSelectAll.Click += new System.EventHandler(this.btnSelectAll_Click);
            // 
            // btnSelectNone
            // 
            this.btnSelectNone.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnSelectNone.AutoSize = true;
            this.btnSelectNone.Location = new System.Drawing.Point(130, 394);
            this.btnSelectNone.Name = "btnSelectNone";
            this.btnSelectNone.Size = new System.Drawing.Size(63, 13);
            this.btnSelectNone.TabIndex = 7;
            this.btnSelectNone.TabStop = true;
            this.btnSelectNone.Text = "Select none";
            this.btnSelectNone.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            this.btnSelectNone.Click += new System.EventHandler(this.bntSelectNone_Click);
            // 
            // EnumOrPreferencePointEditor
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.ClientSize = new System.Drawing.Size(512, 424);
            this.Controls.Add(this.btnSelectNone);
            this.Controls.Add(this.btnSelectAll);
            this.Controls.Add(this.txtPointName);
            this.Controls.Add(this.chkReadOnly);
            this.Controls.Add(this.lblAccountsLevel);
            this.Controls.Add(this.cboAccountLevels);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.statesEditor);
            this.Name = "EnumOrPreferencePointEditor";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Edit enumerated point";
            this.Controls.SetChildIndex(this.statesEditor, 0);
            this.Controls.SetChildIndex(this.btnOk, 0);
            this.Controls.SetChildIndex(this.btnCancel, 0);
            this.Controls.SetChildIndex(this.label1, 0);
            this.Controls.SetChildIndex(this.cboAccountLevels, 0);
            this.Controls.SetChildIndex(this.lblAccountsLevel, 0);
            this.Controls.SetChildIndex(this.chkReadOnly, 0);
            this.Controls.SetChildIndex(this.txtPointName, 0);
            this.Controls.SetChildIndex(this.btnSelectAll, 0);
            this.Controls.SetChildIndex(this.btnSelectNone, 0);
            ((System.ComponentModel.ISupportInitialize)(this.errProvider)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        #region Storage
 
        /// <summary>
        /// Stored as object and tested against the point interfaces; it is set in OnShowDialog,
        /// before InitializeView and the OK handler use it.
        /// </summary>
        private object mPoint;

        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Label lblAccountsLevel;
        /// <summary>
        /// The editing controls are protected so derived editors can reach them.
        /// </summary>
        protected EnumStatesEditor statesEditor;
        protected AccountLevelsComboBox cboAccountLevels;
        protected System.Windows.Forms.CheckBox chkReadOnly;
        protected DisplayTextbox txtPointName;
        private System.ComponentModel.IContainer components = null;
        private LinkLabel btnSelectAll;
        private LinkLabel btnSelectNone;

        #endregion
    }
}
