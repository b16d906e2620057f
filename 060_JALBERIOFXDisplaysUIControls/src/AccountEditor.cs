/*
 * A user control for editing one account's user name, password and level, with a heading label for
 * the account name. SetContents must run first, because it fills the level list and stores the
 * accounts info whose length limits the handlers and ValidatePassword read. Text and selection
 * changes pass through the private handlers into the On... methods. These raise UserNameChanged or
 * StatusChanged unless the shared mInitMode flag is set between BeginInit and EndInit. Validation
 * results come in through ValidateUserName and ValidatePassword and are kept by the error
 * provider, which HasErrors reads back.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using System.ComponentModel.Design;
using JALBERIO.Common.Collections;
using JALBERIO.Common.Displays.Accounts;
using JALBERIO.Common.Displays;

namespace JALBERIO.FX.Displays.UI.Controls
{
    public partial class AccountEditor : UserControl, IAccountEditor, IEditor, ISupportInitialize, IContentReplace
    {
        #region Constructors
        public AccountEditor()
        {
            InitializeComponent();
        }

        #endregion

        #region Public members

        /// <summary>
        /// The level at index 0 is skipped, so with four levels only those at indexes 1 to 3 become
        /// choices, each shown by its Name. Items are appended and never cleared here.
        /// </summary>
        public void SetContents(GenericSet<ILevel> accountLevels, IAccountsInfo accountInfo, ICharactersInfo charactersInfo)
        {
            cboAccounts.DisplayMember = "Name";

            for (int i = 1; i < accountLevels.Count; i++)
            {
                cboAccounts.Items.Add(accountLevels[i]);
            }

            this.mAccountInfo = accountInfo;

            txtUserName.CharactersController = charactersInfo;
            // MaxLength only limits what the user types; longer text set in code is cut by
            // txtUserName_TextChanged.
            txtUserName.MaxLength = accountInfo.MaxUserNameLength;

            txtPassword.PasswordType = accountInfo.PasswordType;
            txtPassword.CharactersController = charactersInfo;
            txtPassword.MaxLength = mAccountInfo.PasswordLength;
        }

        public bool AccountLevelEnabled
        {
            get { return this.cboAccounts.Enabled; }
            // Disabling the combo also hides its label, while the combo itself stays visible but
            // greyed.
            set
            {
                this.cboAccounts.Enabled = value;
                this.lblAccountLevel.Visible= value;
            }
        }

        public string AccountName
        {
            get { return this.lblAccountName.Text; }
            set { this.lblAccountName.Text = value; }
        }


        /// <summary>
        /// Gets and sets the user name text
        /// </summary>

        public string UserName
        {
            get { return this.txtUserName.Text; }
            set { this.txtUserName.Text = value; }
        }


        /// <summary>
        /// Gets and sets the password text
        /// </summary>

        public string Password
        {
            get { return this.txtPassword.Text; }
            set { this.txtPassword.Text = value; }
        }


        /// <summary>
        /// Gets the selected account level
        /// </summary>
       [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public ILevel AccountLevel
        {
            get { return this.cboAccounts.SelectedItem as ILevel; }
            set { this.cboAccounts.SelectedItem = value; }
        }


        /// <summary>
        /// Passing true clears the error by setting null; passing false attaches the message that
        /// HasErrors then detects.
        /// </summary>
        public void ValidateUserName(bool state)
        {
            string s = state ? null : "User name is not valid, please correct.";
            this.errProvider.SetError(this.txtUserName, s);
        }


        public void ValidatePassword(bool state)
        {
            // With a PasswordLength of 8 the message reads "Password invalid, 8 characters
            // expected."
            string s = state ? null : string.Format("Password invalid, {0} characters expected.", this.mAccountInfo.PasswordLength);
            this.errProvider.SetError(this.txtPassword, s);
        }

        /// <summary>
        /// Clears both boxes and selects the first level with the init flag set, so no change
        /// events fire. Selecting index 0 needs at least one level in the list, or the combo
        /// throws.
        /// </summary>
        public void ResetContent()
        {
            this.BeginInit();
            this.txtUserName.Text = null;
            this.txtPassword.Text = null;
            this.txtPassword.Text = null;
            this.cboAccounts.SelectedIndex = 0;
            this.EndInit();
        }

        public void SetAccountLevelVisible(bool state)
        {
            this.cboAccounts.Visible = state;
            this.lblAccountLevel.Visible = state;

        }

        public bool HasErrors
        {
            // GetError returns an empty string for a control with no error, so any message on
            // either box counts.
            get { return this.errProvider.GetError(this.txtUserName) != "" || this.errProvider.GetError(this.txtPassword) != ""; }
        }

        #endregion

        #region IContentReplace Members

        public void ShowBanner()
        {
            // Each call creates a new presenter over this control and keeps it so that HideBanner
            // can hide it.
            this.mContentPresenter = new ContentPresenter(this);
            this.mContentPresenter.Show();
        }

        public void HideBanner()
        {
            // Does nothing when no banner is shown.
            if (this.mContentPresenter != null)
            {
                this.mContentPresenter.Hide();
                this.mContentPresenter = null;
            }
        }

        #endregion

        #region Events

        public event EventHandler StatusChanged;
        public event EventHandler AccountNameChanged;
        public event EventHandler UserNameChanged;

        #endregion

        #region Impl//Initialisation specific
        /// <summary>
        /// The flag is not a counter: one EndInit call turns events back on after any number of
        /// BeginInit calls.
        /// </summary>
        private bool mInitMode = false;
        public void BeginInit()
        {
            this.mInitMode = true;
        }

        public void EndInit()
        {
            this.mInitMode = false;
        }

        private void txtAccountName_TextChanged(object sender, EventArgs e)
        {
            this.OnAccountNameChanged();            
        }

        protected void OnUserNameChanged()
        {
            // Each raiser drops its event while in init mode or when no handler is attached.
            if (this.mInitMode == false && UserNameChanged != null)
            {
                UserNameChanged(this, EventArgs.Empty);
            }
        }

        protected void OnStatusChanged()
        {
            if (this.mInitMode == false && StatusChanged != null)
            {
                StatusChanged(this, EventArgs.Empty);
            }
        }


        protected void OnAccountNameChanged()
        {
            if (this.mInitMode == false && AccountNameChanged != null)
            {
                AccountNameChanged(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// Returns true only while the text is strictly shorter than the limit, so with a limit of
        /// 10 a 10-character name already returns false.
        /// </summary>
        private bool CheckUserNameLenght()
        {
            return (this.txtUserName.Text.Length < this.mAccountInfo.MaxUserNameLength);
        }

        private void txtUserName_KeyPress(object sender, KeyPressEventArgs e)
        {
            // Control characters such as Backspace still pass, so a full box can be edited down,
            // while other keys are dropped once the limit is reached.
            if (!Char.IsControl(e.KeyChar))
            {

                if (!CheckUserNameLenght())
                {
                    e.Handled = true;
                }
            }
        }

        private void txtUserName_TextChanged(object sender, EventArgs e)
        {
            if (!CheckUserNameLenght())
            {
                // Text over the limit is cut, so 12 characters with a limit of 10 keep the first
                // 10. This handler reads mAccountInfo, so SetContents must run before any text is
                // set.
                this.txtUserName.Text = this.txtUserName.Text.Substring(0, mAccountInfo.MaxUserNameLength);
            }

            this.OnUserNameChanged();
        }

        private void txtPassword_TextChanged(object sender, EventArgs e)
        {
            this.OnStatusChanged();
        }

        private void cboAccounts_SelectedValueChanged(object sender, EventArgs e)
        {
            this.OnStatusChanged();
        }

        private void txtAccountName_Leave(object sender, EventArgs e)
        {
        }


        private ContentPresenter mContentPresenter;
        private IAccountsInfo mAccountInfo;
        #endregion
    }
}
