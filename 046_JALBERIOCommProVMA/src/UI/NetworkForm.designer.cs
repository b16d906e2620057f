namespace JALBERIO.CommPro.VMA.UI
{
    public partial class NetworkForm
    {
        private enum eColumnHeader
        {
            DevSelection=0,
            Device=1,
            DevAddr=2,
            DevAppType=3,
            DevAppID=4
        }
        System.ComponentModel.IContainer components;
        protected System.Windows.Forms.Button btnMainCanc;

        #region "Protected Declarations"

        protected System.Windows.Forms.Button btnMainNext;
        protected System.Windows.Forms.Label lblMainDescription;
        protected System.Windows.Forms.Label lblLogo;
        protected System.Windows.Forms.Label lblMainTitle;
        protected System.Windows.Forms.Button _btnBack;
        protected System.Windows.Forms.Panel panel1;
        protected System.Windows.Forms.Button _btnGo;
        protected System.Windows.Forms.Button _btnCancel;

        #endregion

        #region "Protected Methods"
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
                components.Dispose();
            base.Dispose(disposing);
        }
        #endregion
        #region "Component Designer generated code"

        private System.Windows.Forms.DataGridView _dataGridViewNetwork;
        private System.Windows.Forms.DataGridViewCheckBoxColumn DevSelection;
        private System.Windows.Forms.DataGridViewTextBoxColumn Dev;
        private System.Windows.Forms.DataGridViewTextBoxColumn DevAddr;
        private System.Windows.Forms.DataGridViewTextBoxColumn devAppType;
        private System.Windows.Forms.DataGridViewTextBoxColumn devAppID;
        private System.Windows.Forms.CheckBox _ckBoxSelect;


        private void InitializeComponent()
        {
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle7 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle8 = new System.Windows.Forms.DataGridViewCellStyle();
            this.btnMainCanc = new System.Windows.Forms.Button();
            this.btnMainNext = new System.Windows.Forms.Button();
            this.lblMainDescription = new System.Windows.Forms.Label();
            this.lblLogo = new System.Windows.Forms.Label();
            this.lblMainTitle = new System.Windows.Forms.Label();
            this._btnBack = new System.Windows.Forms.Button();
            this.panel1 = new System.Windows.Forms.Panel();
            this._ckBoxSelect = new System.Windows.Forms.CheckBox();
            this._dataGridViewNetwork = new System.Windows.Forms.DataGridView();
            this.DevSelection = new System.Windows.Forms.DataGridViewCheckBoxColumn();
            this.Dev = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.DevAddr = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.devAppType = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.devAppID = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this._btnGo = new System.Windows.Forms.Button();
            this._btnCancel = new System.Windows.Forms.Button();
            this.panel1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this._dataGridViewNetwork)).BeginInit();
            this.SuspendLayout();
            // 
            // btnMainCanc
            // 
            this.btnMainCanc.Location = new System.Drawing.Point(0, 0);
            this.btnMainCanc.Name = "btnMainCanc";
            this.btnMainCanc.Size = new System.Drawing.Size(75, 23);
            this.btnMainCanc.TabIndex = 9;
            // 
            // btnMainNext
            // 
            this.btnMainNext.Location = new System.Drawing.Point(0, 0);
            this.btnMainNext.Name = "btnMainNext";
            this.btnMainNext.Size = new System.Drawing.Size(75, 23);
            this.btnMainNext.TabIndex = 8;
            // 
            // lblMainDescription
            // 
            this.lblMainDescription.BackColor = System.Drawing.SystemColors.ControlLightLight;
            this.lblMainDescription.Location = new System.Drawing.Point(0, 1);
            this.lblMainDescription.Name = "lblMainDescription";
            this.lblMainDescription.Size = new System.Drawing.Size(490, 60);
            this.lblMainDescription.TabIndex = 3;
            this.lblMainDescription.Text = "  \r\n  \r\n  (C) Copyright Example Devices Ltd 2003..2008\r\n  All rights reserv" +
                "ed";
            // 
            // lblLogo
            // 
            this.lblLogo.ImageAlign = System.Drawing.ContentAlignment.TopLeft;
            this.lblLogo.Location = new System.Drawing.Point(0, 62);
            this.lblLogo.Name = "lblLogo";
            this.lblLogo.Size = new System.Drawing.Size(235, 260);
            this.lblLogo.TabIndex = 4;
            // 
            // lblMainTitle
            // 
            this.lblMainTitle.AutoSize = true;
            this.lblMainTitle.BackColor = System.Drawing.SystemColors.ControlLightLight;
            this.lblMainTitle.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblMainTitle.Location = new System.Drawing.Point(-1, 9);
            this.lblMainTitle.Name = "lblMainTitle";
            this.lblMainTitle.Size = new System.Drawing.Size(148, 13);
            this.lblMainTitle.TabIndex = 5;
            this.lblMainTitle.Text = "  FXVMA - Box Flow Test";
            // 
            // _btnBack
            // 
            this._btnBack.Enabled = false;
            this._btnBack.Location = new System.Drawing.Point(241, 331);
            this._btnBack.Name = "_btnBack";
            this._btnBack.Size = new System.Drawing.Size(75, 23);
            this._btnBack.TabIndex = 6;
            this._btnBack.Text = "< Back";
            this._btnBack.UseVisualStyleBackColor = true;
            this._btnBack.Click += new System.EventHandler(this._btnMainBack_Click);
            // 
            // panel1
            // 
            this.panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.panel1.Controls.Add(this._ckBoxSelect);
            this.panel1.Controls.Add(this._dataGridViewNetwork);
            this.panel1.Location = new System.Drawing.Point(0, 62);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(490, 259);
            this.panel1.TabIndex = 7;
            // 
            // _ckBoxSelect
            // 
            this._ckBoxSelect.AutoSize = true;
            this._ckBoxSelect.Checked = true;
            this._ckBoxSelect.CheckState = System.Windows.Forms.CheckState.Checked;
            this._ckBoxSelect.Location = new System.Drawing.Point(11, 236);
            this._ckBoxSelect.Name = "_ckBoxSelect";
            this._ckBoxSelect.Size = new System.Drawing.Size(82, 17);
            this._ckBoxSelect.TabIndex = 1;
            this._ckBoxSelect.Text = "Deselect All";
            this._ckBoxSelect.UseVisualStyleBackColor = true;
            this._ckBoxSelect.CheckedChanged += new System.EventHandler(this._ckBoxSelect_CheckedChanged);
            // 
            // _dataGridViewNetwork
            // 
            this._dataGridViewNetwork.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this._dataGridViewNetwork.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.DevSelection,
            this.Dev,
            this.DevAddr,
            this.devAppType,
            this.devAppID});
            this._dataGridViewNetwork.Location = new System.Drawing.Point(11, 3);
            this._dataGridViewNetwork.Name = "_dataGridViewNetwork";
            this._dataGridViewNetwork.RowHeadersVisible = false;
            this._dataGridViewNetwork.Size = new System.Drawing.Size(460, 227);
            this._dataGridViewNetwork.TabIndex = 0;
            this._dataGridViewNetwork.CellContentClick += new System.Windows.Forms.DataGridViewCellEventHandler(this._dataGridViewNetwork_CellContentClick);
            // 
            // DevSelection
            // 
            this.DevSelection.HeaderText = "Selection";
            this.DevSelection.Name = "DevSelection";
            this.DevSelection.Width = 60;
            // 
            // Dev
            // 
            this.Dev.HeaderText = "Device";
            this.Dev.Name = "Dev";
            this.Dev.ReadOnly = true;
            this.Dev.Width = 50;
            // 
            // DevAddr
            // 
            dataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter;
            this.DevAddr.DefaultCellStyle = dataGridViewCellStyle7;
            this.DevAddr.HeaderText = "Device Address";
            this.DevAddr.Name = "DevAddr";
            this.DevAddr.ReadOnly = true;
            this.DevAddr.Width = 110;
            // 
            // devAppType
            // 
            dataGridViewCellStyle8.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter;
            this.devAppType.DefaultCellStyle = dataGridViewCellStyle8;
            this.devAppType.HeaderText = "Application Type";
            this.devAppType.Name = "devAppType";
            this.devAppType.ReadOnly = true;
            this.devAppType.Visible = false;
            this.devAppType.Width = 120;
            // 
            // devAppID
            // 
            this.devAppID.HeaderText = "Application ID";
            this.devAppID.Name = "devAppID";
            this.devAppID.ReadOnly = true;
            this.devAppID.Visible = false;
            // 
            // _btnGo
            // 
            this._btnGo.Enabled = false;
            this._btnGo.Location = new System.Drawing.Point(322, 331);
            this._btnGo.Name = "_btnGo";
            this._btnGo.Size = new System.Drawing.Size(75, 23);
            this._btnGo.TabIndex = 6;
            this._btnGo.Text = "Next >";
            this._btnGo.UseVisualStyleBackColor = true;
            this._btnGo.Click += new System.EventHandler(this._btnGo_Click);
            // 
            // _btnCancel
            // 
            this._btnCancel.Enabled = false;
            this._btnCancel.Location = new System.Drawing.Point(403, 331);
            this._btnCancel.Name = "_btnCancel";
            this._btnCancel.Size = new System.Drawing.Size(75, 23);
            this._btnCancel.TabIndex = 6;
            this._btnCancel.Text = "Cancel";
            this._btnCancel.UseVisualStyleBackColor = true;
            this._btnCancel.Click += new System.EventHandler(this._btnCancel_Click);
            // 
            // NetworkForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center;
            this.ClientSize = new System.Drawing.Size(490, 366);
            this.ControlBox = false;
            this.Controls.Add(this.panel1);
            this.Controls.Add(this._btnCancel);
            this.Controls.Add(this._btnGo);
            this.Controls.Add(this._btnBack);
            this.Controls.Add(this.lblMainTitle);
            this.Controls.Add(this.lblLogo);
            this.Controls.Add(this.lblMainDescription);
            this.Controls.Add(this.btnMainNext);
            this.Controls.Add(this.btnMainCanc);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.Name = "NetworkForm";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "FXVMA Plugin";
            this.panel1.ResumeLayout(false);
            this.panel1.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this._dataGridViewNetwork)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion
    }
}
