using JALBERIO.FX.Displays.UI.Controls;

namespace JALBERIO.FX.Displays.UI.Controls
{
    partial class ApplicationButtonEditor
    {
        /// <summary> 
        /// Variabile di progettazione necessaria.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary> 
        /// Pulire le risorse in uso.
        /// </summary>
        /// <param name="disposing">ben&egrave; vero se le risorse gestite devono essere eliminate, false in caso contrario.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Codice generato da Progettazione componenti

        /// <summary> 
        /// Metodo necessario per il supporto della finestra di progettazione. Non modificare 
        /// il contenuto del metodo con l'editor di codice.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(JALBERIO.FX.Displays.UI.Controls.ApplicationButtonEditor));
            this.chkAutorepeat = new System.Windows.Forms.CheckBox();
            this.cboAccountLevel = new System.Windows.Forms.ComboBox();
            this.lblPwdLevel = new System.Windows.Forms.Label();
            this.grpOnPress = new System.Windows.Forms.GroupBox();
            this.taskOnPress = new JALBERIO.FX.Displays.UI.Controls.TaskCollectionEditor();
            this.grpOnRelease = new System.Windows.Forms.GroupBox();
            this.taskOnRelease = new JALBERIO.FX.Displays.UI.Controls.TaskCollectionEditor();
            this.buttonsSelector = new JALBERIO.FX.Displays.UI.Controls.ButtonsSelector();
            this.lblButtons = new System.Windows.Forms.Label();
            this.lblButtonName = new System.Windows.Forms.Label();
            this.picButton = new System.Windows.Forms.PictureBox();
            this.errProvider = new System.Windows.Forms.ErrorProvider(this.components);
            this.grpOnPress.SuspendLayout();
            this.grpOnRelease.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.taskOnPress)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.taskOnRelease)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.picButton)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.errProvider)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.buttonsSelector)).BeginInit();
            this.SuspendLayout();
            // 
            // chkAutorepeat
            // 
            this.chkAutorepeat.AutoSize = true;
            this.chkAutorepeat.Location = new System.Drawing.Point(24, 45);
            this.chkAutorepeat.Name = "chkAutorepeat";
            this.chkAutorepeat.Size = new System.Drawing.Size(81, 17);
            this.chkAutorepeat.TabIndex = 0;
            this.chkAutorepeat.Text = "Autorepeat";
            this.chkAutorepeat.UseVisualStyleBackColor = true;
            this.chkAutorepeat.Visible = false;
            this.chkAutorepeat.CheckedChanged += new System.EventHandler(this.HandleStatusChanged);
            // 
            // cboAccountLevel
            // 
            this.cboAccountLevel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right));
            this.cboAccountLevel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboAccountLevel.Enabled = false;
            this.cboAccountLevel.FormattingEnabled = true;
            this.cboAccountLevel.Location = new System.Drawing.Point(24, 79);
            this.cboAccountLevel.Name = "cboAccountLevel";
            this.cboAccountLevel.Size = new System.Drawing.Size(449, 21);
            this.cboAccountLevel.TabIndex = 8;
            this.cboAccountLevel.Visible = false;
            this.cboAccountLevel.SelectionChangeCommitted += new System.EventHandler(this.HandleStatusChanged);
            // 
            // lblPwdLevel
            // 
            this.lblPwdLevel.AutoSize = true;
            this.lblPwdLevel.Enabled = false;
            this.lblPwdLevel.Location = new System.Drawing.Point(21, 63);
            this.lblPwdLevel.Name = "lblPwdLevel";
            this.lblPwdLevel.Size = new System.Drawing.Size(71, 13);
            this.lblPwdLevel.TabIndex = 7;
            this.lblPwdLevel.Text = "Account &level";
            this.lblPwdLevel.Visible = false;
            // 
            // grpOnPress
            // 
            this.grpOnPress.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.grpOnPress.Controls.Add(this.taskOnPress);
            this.grpOnPress.Location = new System.Drawing.Point(18, 106);
            this.grpOnPress.Name = "grpOnPress";
            this.grpOnPress.Size = new System.Drawing.Size(461, 123);
            this.grpOnPress.TabIndex = 9;
            this.grpOnPress.TabStop = false;
            this.grpOnPress.Text = "On Press";
            // 
            // taskOnPress
            // 
            this.taskOnPress.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right));
            this.taskOnPress.IsValidationTimeEditable = true;
            this.taskOnPress.IsValidationTimeStatic = false;
            this.taskOnPress.Location = new System.Drawing.Point(6, 20);
            this.taskOnPress.Name = "taskOnPress";
            this.taskOnPress.Size = new System.Drawing.Size(449, 97);
            this.taskOnPress.TabIndex = 0;
            // 
            // grpOnRelease
            // 
            this.grpOnRelease.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.grpOnRelease.Controls.Add(this.taskOnRelease);
            this.grpOnRelease.Location = new System.Drawing.Point(18, 235);
            this.grpOnRelease.Name = "grpOnRelease";
            this.grpOnRelease.Size = new System.Drawing.Size(461, 123);
            this.grpOnRelease.TabIndex = 10;
            this.grpOnRelease.TabStop = false;
            this.grpOnRelease.Text = "On Release";
            // 
            // taskOnRelease
            // 
            this.taskOnRelease.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right));
            this.taskOnRelease.IsValidationTimeEditable = false;
            this.taskOnRelease.IsValidationTimeStatic = true;
            this.taskOnRelease.Location = new System.Drawing.Point(6, 20);
            this.taskOnRelease.Name = "taskOnRelease";
            this.taskOnRelease.Size = new System.Drawing.Size(449, 97);
            this.taskOnRelease.TabIndex = 1;
            // 
            // buttonsSelector
            // 
            this.buttonsSelector.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.buttonsSelector.IsEditable = false;
            this.buttonsSelector.SelectedButtons = ((JALBERIO.Common.Collections.GenericSet<JALBERIO.Common.Displays.Buttons.IButton>)(resources.GetObject("buttonsSelector.SelectedButtons")));
            this.buttonsSelector.Location = new System.Drawing.Point(19, 387);
            this.buttonsSelector.Name = "buttonsSelector";
            this.buttonsSelector.Size = new System.Drawing.Size(455, 101);
            this.buttonsSelector.TabIndex = 11;
            this.buttonsSelector.Visible = false;
            // 
            // lblButtons
            // 
            this.lblButtons.AutoSize = true;
            this.lblButtons.Location = new System.Drawing.Point(20, 368);
            this.lblButtons.Name = "lblButtons";
            this.lblButtons.Size = new System.Drawing.Size(99, 13);
            this.lblButtons.TabIndex = 12;
            this.lblButtons.Text = "&Associated buttons";
            this.lblButtons.Visible = false;
            // 
            // lblButtonName
            // 
            this.lblButtonName.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.lblButtonName.Font = new System.Drawing.Font("Tahoma", 14F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblButtonName.ForeColor = System.Drawing.Color.DarkBlue;
            this.lblButtonName.Location = new System.Drawing.Point(62, 12);
            this.lblButtonName.Margin = new System.Windows.Forms.Padding(3, 7, 3, 0);
            this.lblButtonName.Name = "lblButtonName";
            this.lblButtonName.Size = new System.Drawing.Size(412, 23);
            this.lblButtonName.TabIndex = 13;
            this.lblButtonName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // picButton
            // 
            this.picButton.Location = new System.Drawing.Point(24, 7);
            this.picButton.Name = "picButton";
            this.picButton.Size = new System.Drawing.Size(32, 32);
            this.picButton.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.picButton.TabIndex = 14;
            this.picButton.TabStop = false;
            // 
            // errProvider
            // 
            this.errProvider.ContainerControl = this;
            // 
            // ApplicationButtonEditor
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.AutoValidate = System.Windows.Forms.AutoValidate.EnablePreventFocusChange;
            this.Controls.Add(this.picButton);
            this.Controls.Add(this.lblButtonName);
            this.Controls.Add(this.chkAutorepeat);
            this.Controls.Add(this.lblButtons);
            this.Controls.Add(this.buttonsSelector);
            this.Controls.Add(this.grpOnRelease);
            this.Controls.Add(this.grpOnPress);
            this.Controls.Add(this.cboAccountLevel);
            this.Controls.Add(this.lblPwdLevel);
            this.DoubleBuffered = true;
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.MinimumSize = new System.Drawing.Size(500, 505);
            this.Name = "ApplicationButtonEditor";
            this.Size = new System.Drawing.Size(500, 543);
            this.grpOnPress.ResumeLayout(false);
            this.grpOnRelease.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.taskOnPress)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.taskOnRelease)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.picButton)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.errProvider)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.buttonsSelector)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.CheckBox chkAutorepeat;
        private System.Windows.Forms.ComboBox cboAccountLevel;
        private System.Windows.Forms.Label lblPwdLevel;
        private System.Windows.Forms.GroupBox grpOnPress;
        private System.Windows.Forms.GroupBox grpOnRelease;
        private TaskCollectionEditor taskOnPress;
        private TaskCollectionEditor taskOnRelease;
        private ButtonsSelector buttonsSelector;
        private System.Windows.Forms.Label lblButtons;
        private System.Windows.Forms.ErrorProvider errProvider;
        private System.Windows.Forms.Label lblButtonName;
        private System.Windows.Forms.PictureBox picButton;
    }
}
