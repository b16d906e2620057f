namespace JALBERIO.FX.Displays.UI.Controls
{
    partial class FolderEditor
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.chkShowOnMenu = new System.Windows.Forms.CheckBox();
            this.lblFolderNameOnMenu = new System.Windows.Forms.Label();
            this.lblEnablingCondition = new System.Windows.Forms.Label();
            this.cboConditions = new System.Windows.Forms.ComboBox();
            this.clbInactiveButtons = new System.Windows.Forms.CheckedListBox();
            this.lblInactiveButtons = new System.Windows.Forms.Label();
            this.btnSelectAll = new System.Windows.Forms.LinkLabel();
            this.btnSelectNone = new System.Windows.Forms.LinkLabel();
            this.errProvider = new System.Windows.Forms.ErrorProvider(this.components);
            this.ttMain = new System.Windows.Forms.ToolTip(this.components);
            this.lblPwdLevel = new System.Windows.Forms.Label();
            this.txtMenuName = new DisplayTextbox();
            this.cboAccountLevel = new AccountLevelsComboBox();
            this.lblFolderName = new System.Windows.Forms.Label();
            ((System.ComponentModel.ISupportInitialize)(this.errProvider)).BeginInit();
            this.SuspendLayout();
            // 
            // chkShowOnMenu
            // 
            this.chkShowOnMenu.AutoSize = true;
            this.chkShowOnMenu.Location = new System.Drawing.Point(17, 52);
            this.chkShowOnMenu.Name = "chkShowOnMenu";
            this.chkShowOnMenu.Size = new System.Drawing.Size(114, 17);
            this.chkShowOnMenu.TabIndex = 2;
            this.chkShowOnMenu.Text = "&Associate to menu";
            this.ttMain.SetToolTip(this.chkShowOnMenu, "Check to link this folder to a menu");
            this.chkShowOnMenu.UseVisualStyleBackColor = true;
            this.chkShowOnMenu.CheckedChanged += new System.EventHandler(this.HandleStatusUpdate);
            // 
            // lblFolderNameOnMenu
            // 
            this.lblFolderNameOnMenu.AutoSize = true;
            this.lblFolderNameOnMenu.Location = new System.Drawing.Point(15, 72);
            this.lblFolderNameOnMenu.Name = "lblFolderNameOnMenu";
            this.lblFolderNameOnMenu.Size = new System.Drawing.Size(62, 13);
            this.lblFolderNameOnMenu.TabIndex = 3;
            this.lblFolderNameOnMenu.Text = "Me&nu name";
            // 
            // lblEnablingCondition
            // 
            this.lblEnablingCondition.AutoSize = true;
            this.lblEnablingCondition.Location = new System.Drawing.Point(15, 160);
            this.lblEnablingCondition.Name = "lblEnablingCondition";
            this.lblEnablingCondition.Size = new System.Drawing.Size(93, 13);
            this.lblEnablingCondition.TabIndex = 7;
            this.lblEnablingCondition.Text = "&Enabling condition";
            // 
            // cboConditions
            // 
            this.cboConditions.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.cboConditions.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboConditions.FormattingEnabled = true;
            this.cboConditions.Location = new System.Drawing.Point(16, 178);
            this.cboConditions.Margin = new System.Windows.Forms.Padding(3, 5, 3, 3);
            this.cboConditions.Name = "cboConditions";
            this.cboConditions.Size = new System.Drawing.Size(287, 21);
            this.cboConditions.TabIndex = 8;
            this.ttMain.SetToolTip(this.cboConditions, "Condition enabling entering pages on this folder");
            this.cboConditions.SelectedValueChanged += new System.EventHandler(this.cboConditions_SelectedValueChanged);
            // 
            // clbInactiveButtons
            // 
            this.clbInactiveButtons.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.clbInactiveButtons.CheckOnClick = true;
            this.clbInactiveButtons.FormattingEnabled = true;
            this.clbInactiveButtons.Location = new System.Drawing.Point(16, 229);
            this.clbInactiveButtons.Margin = new System.Windows.Forms.Padding(3, 5, 3, 3);
            this.clbInactiveButtons.Name = "clbInactiveButtons";
            this.clbInactiveButtons.Size = new System.Drawing.Size(287, 116);
            this.clbInactiveButtons.TabIndex = 10;
            this.clbInactiveButtons.ItemCheck += new System.Windows.Forms.ItemCheckEventHandler(this.clbInactiveButtons_ItemCheck);
            // 
            // lblInactiveButtons
            // 
            this.lblInactiveButtons.AutoSize = true;
            this.lblInactiveButtons.Location = new System.Drawing.Point(14, 211);
            this.lblInactiveButtons.Name = "lblInactiveButtons";
            this.lblInactiveButtons.Size = new System.Drawing.Size(86, 13);
            this.lblInactiveButtons.TabIndex = 9;
            this.lblInactiveButtons.Text = "&Inactive buttons";
            // 
            // btnSelectAll
            // 
            this.btnSelectAll.AutoSize = true;
            this.btnSelectAll.Location = new System.Drawing.Point(14, 358);
            this.btnSelectAll.Name = "btnSelectAll";
            this.btnSelectAll.Size = new System.Drawing.Size(89, 13);
            this.btnSelectAll.TabIndex = 11;
            this.btnSelectAll.TabStop = true;
            this.btnSelectAll.Text = "Select all buttons";
            this.btnSelectAll.Click += new System.EventHandler(this.btnSelectAll_Click);
            // 
            // btnSelectNone
            // 
            this.btnSelectNone.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.btnSelectNone.AutoSize = true;
            this.btnSelectNone.Location = new System.Drawing.Point(204, 358);
            this.btnSelectNone.Name = "btnSelectNone";
            this.btnSelectNone.Size = new System.Drawing.Size(101, 13);
            this.btnSelectNone.TabIndex = 12;
            this.btnSelectNone.TabStop = true;
            this.btnSelectNone.Text = "Unselect all buttons";
            this.btnSelectNone.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            this.btnSelectNone.Click += new System.EventHandler(this.btnSelectNone_Click);
            // 
            // errProvider
            // 
            this.errProvider.ContainerControl = this;
            // 
            // lblPwdLevel
            // 
            this.lblPwdLevel.AutoSize = true;
            this.lblPwdLevel.Location = new System.Drawing.Point(15, 119);
            this.lblPwdLevel.Name = "lblPwdLevel";
            this.lblPwdLevel.Size = new System.Drawing.Size(71, 13);
            this.lblPwdLevel.TabIndex = 5;
            this.lblPwdLevel.Text = "Account &level";
            // 
            // txtMenuName
            // 
            this.txtMenuName.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.txtMenuName.CharactersController = null;
            this.txtMenuName.EditingControlDataGridView = null;
            this.txtMenuName.EditingControlFormattedValue = "";
            this.txtMenuName.EditingControlRowIndex = 0;
            this.txtMenuName.EditingControlValueChanged = false;
            this.txtMenuName.Location = new System.Drawing.Point(17, 90);
            this.txtMenuName.Name = "txtMenuName";
            this.txtMenuName.ShowError = true;
            this.txtMenuName.Size = new System.Drawing.Size(286, 21);
            this.txtMenuName.TabIndex = 14;
            this.txtMenuName.TextChanged += new System.EventHandler(this.HandleStatusUpdate);
            // 
            // cboAccountLevel
            // 
            this.cboAccountLevel.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.cboAccountLevel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboAccountLevel.FormattingEnabled = true;
            this.cboAccountLevel.Location = new System.Drawing.Point(15, 135);
            this.cboAccountLevel.Name = "cboAccountLevel";
            this.cboAccountLevel.Size = new System.Drawing.Size(286, 21);
            this.cboAccountLevel.TabIndex = 15;
            this.cboAccountLevel.AccountLevelChanged += new System.EventHandler<System.EventArgs>(this.cboAccountLevel_AccountLevelChanged);
            // 
            // lblFolderName
            // 
            this.lblFolderName.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.lblFolderName.Font = new System.Drawing.Font("Tahoma", 14F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblFolderName.ForeColor = System.Drawing.Color.DarkBlue;
            this.lblFolderName.Location = new System.Drawing.Point(14, 16);
            this.lblFolderName.Margin = new System.Windows.Forms.Padding(3, 7, 3, 0);
            this.lblFolderName.Name = "lblFolderName";
            this.lblFolderName.Size = new System.Drawing.Size(287, 23);
            this.lblFolderName.TabIndex = 16;
            this.lblFolderName.Text = "Folder name...";
            this.lblFolderName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // FolderEditor
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.lblFolderName);
            this.Controls.Add(this.cboAccountLevel);
            this.Controls.Add(this.txtMenuName);
            this.Controls.Add(this.lblPwdLevel);
            this.Controls.Add(this.btnSelectNone);
            this.Controls.Add(this.btnSelectAll);
            this.Controls.Add(this.lblInactiveButtons);
            this.Controls.Add(this.clbInactiveButtons);
            this.Controls.Add(this.cboConditions);
            this.Controls.Add(this.lblEnablingCondition);
            this.Controls.Add(this.lblFolderNameOnMenu);
            this.Controls.Add(this.chkShowOnMenu);
            this.DoubleBuffered = true;
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.MinimumSize = new System.Drawing.Size(217, 380);
            this.Name = "FolderEditor";
            this.Size = new System.Drawing.Size(324, 380);
            ((System.ComponentModel.ISupportInitialize)(this.errProvider)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion

        private System.Windows.Forms.CheckBox chkShowOnMenu;
        private System.Windows.Forms.Label lblFolderNameOnMenu;
        private System.Windows.Forms.Label lblEnablingCondition;
        private System.Windows.Forms.ComboBox cboConditions;
        private System.Windows.Forms.CheckedListBox clbInactiveButtons;
        private System.Windows.Forms.Label lblInactiveButtons;
        private System.Windows.Forms.LinkLabel btnSelectAll;
        private System.Windows.Forms.LinkLabel btnSelectNone;
        private System.Windows.Forms.ToolTip ttMain;
        private System.Windows.Forms.ErrorProvider errProvider;
        private System.Windows.Forms.Label lblPwdLevel;
        private DisplayTextbox txtMenuName;
        private AccountLevelsComboBox cboAccountLevel;
        private System.Windows.Forms.Label lblFolderName;
    }
}
