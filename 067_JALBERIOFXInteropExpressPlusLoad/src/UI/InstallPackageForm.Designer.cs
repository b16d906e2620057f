namespace JALBERIO.FX.Interop.ExpressPlusLoader.ApplicationSelector.UI
{
    partial class InstallPackageForm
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

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(InstallPackageForm));
            this._btnOk = new System.Windows.Forms.Button();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this._btnBrowse = new System.Windows.Forms.Button();
            this._txtoutput = new System.Windows.Forms.TextBox();
            this.label1 = new System.Windows.Forms.Label();
            this._chkHWDoc = new System.Windows.Forms.CheckBox();
            this._chkResFiles = new System.Windows.Forms.CheckBox();
            this._chkProtocol = new System.Windows.Forms.CheckBox();
            this._groupBoxPackage = new System.Windows.Forms.GroupBox();
            this.tabRegisterTemplate1 = new JALBERIO.FX.Interop.ExpressPlusLoader.ApplicationSelector.UI.Controls.TabRegisterTemplate();
            this._btnCancel = new System.Windows.Forms.Button();
            this.groupBox1.SuspendLayout();
            this._groupBoxPackage.SuspendLayout();
            this.SuspendLayout();
            // 
            // _btnOk
            // 
            this._btnOk.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this._btnOk.Location = new System.Drawing.Point(368, 484);
            this._btnOk.Name = "_btnOk";
            this._btnOk.Size = new System.Drawing.Size(86, 26);
            this._btnOk.TabIndex = 1;
            this._btnOk.Text = "&Ok";
            this._btnOk.UseVisualStyleBackColor = true;
            this._btnOk.Click += new System.EventHandler(this._btnOk_Click);
            // 
            // groupBox1
            // 
            this.groupBox1.Controls.Add(this._btnBrowse);
            this.groupBox1.Controls.Add(this._txtoutput);
            this.groupBox1.Controls.Add(this.label1);
            this.groupBox1.Controls.Add(this._chkHWDoc);
            this.groupBox1.Controls.Add(this._chkResFiles);
            this.groupBox1.Controls.Add(this._chkProtocol);
            this.groupBox1.Location = new System.Drawing.Point(12, 12);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(534, 157);
            this.groupBox1.TabIndex = 2;
            this.groupBox1.TabStop = false;
            this.groupBox1.Text = "File Preferences";
            // 
            // _btnBrowse
            // 
            this._btnBrowse.Location = new System.Drawing.Point(467, 125);
            this._btnBrowse.Name = "_btnBrowse";
            this._btnBrowse.Size = new System.Drawing.Size(27, 20);
            this._btnBrowse.TabIndex = 3;
            this._btnBrowse.Text = "...";
            this._btnBrowse.UseVisualStyleBackColor = true;
            this._btnBrowse.Click += new System.EventHandler(this._btnBrowse_Click);
            // 
            // _txtoutput
            // 
            this._txtoutput.Location = new System.Drawing.Point(16, 125);
            this._txtoutput.Name = "_txtoutput";
            this._txtoutput.Size = new System.Drawing.Size(445, 20);
            this._txtoutput.TabIndex = 2;
            this._txtoutput.Validating += new System.ComponentModel.CancelEventHandler(this._txtoutput_Validating);
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(13, 107);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(71, 13);
            this.label1.TabIndex = 1;
            this.label1.Text = "Files location:";
            // 
            // _chkHWDoc
            // 
            this._chkHWDoc.AutoSize = true;
            this._chkHWDoc.Location = new System.Drawing.Point(16, 26);
            this._chkHWDoc.Name = "_chkHWDoc";
            this._chkHWDoc.Size = new System.Drawing.Size(213, 17);
            this._chkHWDoc.TabIndex = 0;
            this._chkHWDoc.Text = "Generate Hardware I/O Documentation";
            this._chkHWDoc.UseVisualStyleBackColor = true;
            this._chkHWDoc.Click += new System.EventHandler(this._chkHWDoc_Click);
            // 
            // _chkResFiles
            // 
            this._chkResFiles.AutoSize = true;
            this._chkResFiles.Location = new System.Drawing.Point(16, 72);
            this._chkResFiles.Name = "_chkResFiles";
            this._chkResFiles.Size = new System.Drawing.Size(328, 17);
            this._chkResFiles.TabIndex = 0;
            this._chkResFiles.Text = "Generate Network Protocol files (N2Open .prn, LON Resources)";
            this._chkResFiles.UseVisualStyleBackColor = true;
            this._chkResFiles.Click += new System.EventHandler(this._chkResFiles_Click);
            // 
            // _chkProtocol
            // 
            this._chkProtocol.AutoSize = true;
            this._chkProtocol.Location = new System.Drawing.Point(16, 49);
            this._chkProtocol.Name = "_chkProtocol";
            this._chkProtocol.Size = new System.Drawing.Size(280, 17);
            this._chkProtocol.TabIndex = 0;
            this._chkProtocol.Text = "Generate Protocol Documentation (BACnet, N2, LON)";
            this._chkProtocol.UseVisualStyleBackColor = true;
            this._chkProtocol.Click += new System.EventHandler(this._chkProtocol_Click);
            // 
            // _groupBoxPackage
            // 
            this._groupBoxPackage.Controls.Add(this.tabRegisterTemplate1);
            this._groupBoxPackage.Location = new System.Drawing.Point(12, 175);
            this._groupBoxPackage.Name = "_groupBoxPackage";
            this._groupBoxPackage.Size = new System.Drawing.Size(534, 306);
            this._groupBoxPackage.TabIndex = 3;
            this._groupBoxPackage.TabStop = false;
            this._groupBoxPackage.Text = "Manage Packages";
            // 
            // tabRegisterTemplate1
            // 
            this.tabRegisterTemplate1.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.tabRegisterTemplate1.Location = new System.Drawing.Point(6, 19);
            this.tabRegisterTemplate1.Name = "tabRegisterTemplate1";
            this.tabRegisterTemplate1.Size = new System.Drawing.Size(522, 275);
            this.tabRegisterTemplate1.TabIndex = 0;
            // 
            // _btnCancel
            // 
            this._btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this._btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this._btnCancel.Location = new System.Drawing.Point(460, 485);
            this._btnCancel.Name = "_btnCancel";
            this._btnCancel.Size = new System.Drawing.Size(86, 26);
            this._btnCancel.TabIndex = 4;
            this._btnCancel.Text = "&Cancel";
            this._btnCancel.UseVisualStyleBackColor = true;
            this._btnCancel.Click += new System.EventHandler(this._btnCancel_Click);
            // 
            // InstallPackageForm
            // 
            this.AcceptButton = this._btnOk;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this._btnCancel;
            this.ClientSize = new System.Drawing.Size(554, 522);
            this.Controls.Add(this._btnCancel);
            this.Controls.Add(this._groupBoxPackage);
            this.Controls.Add(this.groupBox1);
            this.Controls.Add(this._btnOk);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "InstallPackageForm";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Application Wizard Preferences";
            this.groupBox1.ResumeLayout(false);
            this.groupBox1.PerformLayout();
            this._groupBoxPackage.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.Button _btnOk;
        private System.Windows.Forms.GroupBox groupBox1;
        private System.Windows.Forms.CheckBox _chkHWDoc;
        private System.Windows.Forms.CheckBox _chkResFiles;
        private System.Windows.Forms.CheckBox _chkProtocol;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Button _btnBrowse;
        private System.Windows.Forms.TextBox _txtoutput;
        private System.Windows.Forms.GroupBox _groupBoxPackage;
        private System.Windows.Forms.Button _btnCancel;
        private JALBERIO.FX.Interop.ExpressPlusLoader.ApplicationSelector.UI.Controls.TabRegisterTemplate tabRegisterTemplate1;
    }
}
