namespace JALBERIO.FX.Displays.UI.Controls
{
    partial class AccountEditor
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.cboAccounts = new System.Windows.Forms.ComboBox();
            this.lblAccountLevel = new System.Windows.Forms.Label();
            this.lblPassword = new System.Windows.Forms.Label();
            this.lblUserName = new System.Windows.Forms.Label();
            this.errProvider = new System.Windows.Forms.ErrorProvider(this.components);
            this.lblAccountName = new System.Windows.Forms.Label();
            this.txtUserName = new JALBERIO.FX.Displays.UI.Controls.DisplayTextbox();
            this.txtPassword = new JALBERIO.FX.Displays.UI.Controls.DisplayTextbox();
            ((System.ComponentModel.ISupportInitialize)(this.errProvider)).BeginInit();
            this.SuspendLayout();
            // 
            // cboAccounts
            // 
            this.cboAccounts.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.cboAccounts.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboAccounts.FormattingEnabled = true;
            this.cboAccounts.Location = new System.Drawing.Point(13, 155);
            this.cboAccounts.Name = "cboAccounts";
            this.cboAccounts.Size = new System.Drawing.Size(287, 21);
            this.cboAccounts.TabIndex = 7;
            this.cboAccounts.SelectedValueChanged += new System.EventHandler(this.cboAccounts_SelectedValueChanged);
            // 
            // lblAccountLevel
            // 
            this.lblAccountLevel.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.lblAccountLevel.AutoSize = true;
            this.lblAccountLevel.Location = new System.Drawing.Point(10, 139);
            this.lblAccountLevel.Name = "lblAccountLevel";
            this.lblAccountLevel.Size = new System.Drawing.Size(33, 13);
            this.lblAccountLevel.TabIndex = 6;
            this.lblAccountLevel.Text = "&Level";
            // 
            // lblPassword
            // 
            this.lblPassword.AutoSize = true;
            this.lblPassword.Location = new System.Drawing.Point(10, 97);
            this.lblPassword.Name = "lblPassword";
            this.lblPassword.Size = new System.Drawing.Size(53, 13);
            this.lblPassword.TabIndex = 4;
            this.lblPassword.Text = "&Password";
            // 
            // lblUserName
            // 
            this.lblUserName.AutoSize = true;
            this.lblUserName.Location = new System.Drawing.Point(10, 54);
            this.lblUserName.Name = "lblUserName";
            this.lblUserName.Size = new System.Drawing.Size(58, 13);
            this.lblUserName.TabIndex = 2;
            this.lblUserName.Text = "&User name";
            // 
            // errProvider
            // 
            this.errProvider.ContainerControl = this;
            // 
            // lblAccountName
            // 
            this.lblAccountName.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.lblAccountName.Font = new System.Drawing.Font("Tahoma", 14F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblAccountName.ForeColor = System.Drawing.Color.DarkBlue;
            this.lblAccountName.Location = new System.Drawing.Point(13, 16);
            this.lblAccountName.Margin = new System.Windows.Forms.Padding(3, 7, 3, 0);
            this.lblAccountName.Name = "lblAccountName";
            this.lblAccountName.Size = new System.Drawing.Size(287, 23);
            this.lblAccountName.TabIndex = 17;
            this.lblAccountName.Text = "Account name...";
            this.lblAccountName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // txtUserName
            // 
            this.txtUserName.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.txtUserName.CharactersController = null;
            this.txtUserName.EditingControlDataGridView = null;
            this.txtUserName.EditingControlFormattedValue = "";
            this.txtUserName.EditingControlRowIndex = 0;
            this.txtUserName.EditingControlValueChanged = false;
            this.txtUserName.Location = new System.Drawing.Point(13, 71);
            this.txtUserName.Name = "txtUserName";
            this.txtUserName.ShowError = true;
            this.txtUserName.Size = new System.Drawing.Size(287, 20);
            this.txtUserName.TabIndex = 3;
            this.txtUserName.TextChanged += new System.EventHandler(this.txtUserName_TextChanged);
            // 
            // txtPassword
            // 
            this.txtPassword.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.txtPassword.CharactersController = null;
            this.txtPassword.EditingControlDataGridView = null;
            this.txtPassword.EditingControlFormattedValue = "";
            this.txtPassword.EditingControlRowIndex = 0;
            this.txtPassword.EditingControlValueChanged = false;
            this.txtPassword.Location = new System.Drawing.Point(13, 113);
            this.txtPassword.Name = "txtPassword";
            this.txtPassword.ShowError = true;
            this.txtPassword.Size = new System.Drawing.Size(287, 20);
            this.txtPassword.TabIndex = 5;
            this.txtPassword.TextChanged += new System.EventHandler(this.txtPassword_TextChanged);
            // 
            // AccountEditor
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.lblAccountName);
            this.Controls.Add(this.txtUserName);
            this.Controls.Add(this.txtPassword);
            this.Controls.Add(this.cboAccounts);
            this.Controls.Add(this.lblAccountLevel);
            this.Controls.Add(this.lblPassword);
            this.Controls.Add(this.lblUserName);
            this.DoubleBuffered = true;
            this.Name = "AccountEditor";
            this.Size = new System.Drawing.Size(330, 190);
            ((System.ComponentModel.ISupportInitialize)(this.errProvider)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.ComboBox cboAccounts;
        private System.Windows.Forms.Label lblAccountLevel;
        private System.Windows.Forms.Label lblPassword;
        private System.Windows.Forms.Label lblUserName;
        private System.Windows.Forms.ErrorProvider errProvider;
        private DisplayTextbox txtPassword;
        private DisplayTextbox txtUserName;
        private System.Windows.Forms.Label lblAccountName;
    }
}
