namespace JALBERIO.FX.UI.ConditionsEditor
{
    partial class MainForm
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

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(MainForm));
            this._ConditionsTreeView = new System.Windows.Forms.TreeView();
            this.label1 = new System.Windows.Forms.Label();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this._conditionEditor = new ConditionEditor();
            this._btnOk = new System.Windows.Forms.Button();
            this._imageList = new System.Windows.Forms.ImageList(this.components);
            this._conditionsMenuStrip = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.addToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.removeToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this._btnCancel = new System.Windows.Forms.Button();
            this._btnApplay = new System.Windows.Forms.Button();
            this.groupBox1.SuspendLayout();
            this._conditionsMenuStrip.SuspendLayout();
            this.SuspendLayout();
            // 
            // _ConditionsTreeView
            // 
            this._ConditionsTreeView.Location = new System.Drawing.Point(3, 16);
            this._ConditionsTreeView.Name = "_ConditionsTreeView";
            this._ConditionsTreeView.Size = new System.Drawing.Size(184, 353);
            this._ConditionsTreeView.TabIndex = 1;
            this._ConditionsTreeView.AfterSelect += new System.Windows.Forms.TreeViewEventHandler(this._ConditionsTreeView_AfterSelect);
            this._ConditionsTreeView.KeyUp += new System.Windows.Forms.KeyEventHandler(this._ConditionsTreeView_KeyUp);
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(0, 0);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(56, 13);
            this.label1.TabIndex = 2;
            this.label1.Text = "Conditions";
            // 
            // groupBox1
            // 
            this.groupBox1.Controls.Add(this._conditionEditor);
            this.groupBox1.Location = new System.Drawing.Point(193, 0);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(623, 369);
            this.groupBox1.TabIndex = 3;
            this.groupBox1.TabStop = false;
            this.groupBox1.Text = "Condition Designer";
            // 
            // _conditionEditor
            // 
            this._conditionEditor.ExtendedErrorReport = false;
            this._conditionEditor.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this._conditionEditor.Location = new System.Drawing.Point(6, 19);
            this._conditionEditor.MinimumSize = new System.Drawing.Size(613, 334);
            this._conditionEditor.Name = "_conditionEditor";
            this._conditionEditor.Size = new System.Drawing.Size(613, 334);
            this._conditionEditor.TabIndex = 0;
            // 
            // _btnOk
            // 
            this._btnOk.Location = new System.Drawing.Point(579, 378);
            this._btnOk.Name = "_btnOk";
            this._btnOk.Size = new System.Drawing.Size(75, 25);
            this._btnOk.TabIndex = 4;
            this._btnOk.Text = "&Ok";
            this._btnOk.UseVisualStyleBackColor = true;
            this._btnOk.Click += new System.EventHandler(this._btnClose_Click);
            // 
            // _imageList
            // 
            this._imageList.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit;
            this._imageList.ImageSize = new System.Drawing.Size(16, 16);
            this._imageList.TransparentColor = System.Drawing.Color.Transparent;
            // 
            // _conditionsMenuStrip
            // 
            this._conditionsMenuStrip.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.addToolStripMenuItem,
            this.removeToolStripMenuItem});
            this._conditionsMenuStrip.Name = "_conditionsMenuStrip";
            this._conditionsMenuStrip.Size = new System.Drawing.Size(118, 48);
            // 
            // addToolStripMenuItem
            // 
            this.addToolStripMenuItem.Image = Resource.notepad;
            this.addToolStripMenuItem.Name = "addToolStripMenuItem";
            this.addToolStripMenuItem.Size = new System.Drawing.Size(117, 22);
            this.addToolStripMenuItem.Text = "New...";
            this.addToolStripMenuItem.Click += new System.EventHandler(this.addToolStripMenuItem_Click);
            // 
            // removeToolStripMenuItem
            // 
            this.removeToolStripMenuItem.Image = Resource.remove;
            this.removeToolStripMenuItem.Name = "removeToolStripMenuItem";
            this.removeToolStripMenuItem.Size = new System.Drawing.Size(117, 22);
            this.removeToolStripMenuItem.Text = "Remove";
            this.removeToolStripMenuItem.Click += new System.EventHandler(this.removeToolStripMenuItem_Click);
            // 
            // _btnCancel
            // 
            this._btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this._btnCancel.Location = new System.Drawing.Point(660, 378);
            this._btnCancel.Name = "_btnCancel";
            this._btnCancel.Size = new System.Drawing.Size(75, 25);
            this._btnCancel.TabIndex = 5;
            this._btnCancel.Text = "&Cancel";
            this._btnCancel.UseVisualStyleBackColor = true;
            this._btnCancel.Click += new System.EventHandler(this._btnCancel_Click);
            // 
            // _btnApplay
            // 
            this._btnApplay.Location = new System.Drawing.Point(741, 378);
            this._btnApplay.Name = "_btnApplay";
            this._btnApplay.Size = new System.Drawing.Size(75, 25);
            this._btnApplay.TabIndex = 6;
            this._btnApplay.Text = "&Apply";
            this._btnApplay.UseVisualStyleBackColor = true;
            this._btnApplay.Click += new System.EventHandler(this._btnApplay_Click);
            // 
            // MainForm
            // 
            this.AcceptButton = this._btnOk;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this._btnCancel;
            this.ClientSize = new System.Drawing.Size(819, 405);
            this.Controls.Add(this._btnOk);
            this.Controls.Add(this._btnApplay);
            this.Controls.Add(this.groupBox1);
            this.Controls.Add(this._btnCancel);
            this.Controls.Add(this._ConditionsTreeView);
            this.Controls.Add(this.label1);
            this.DoubleBuffered = true;
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "MainForm";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Conditions Editor";
            this.groupBox1.ResumeLayout(false);
            this._conditionsMenuStrip.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.TreeView _ConditionsTreeView;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.GroupBox groupBox1;
        private ConditionEditor _conditionEditor;
        private System.Windows.Forms.Button _btnOk;
        private System.Windows.Forms.ImageList _imageList;
        private System.Windows.Forms.ContextMenuStrip _conditionsMenuStrip;
        private System.Windows.Forms.ToolStripMenuItem addToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem removeToolStripMenuItem;
        private System.Windows.Forms.Button _btnCancel;
        private System.Windows.Forms.Button _btnApplay;
    }
}
