namespace JALBERIO.FX.Displays.UI.Controls
{
    partial class DateTimePointEditor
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
            label1 = new System.Windows.Forms.Label();
            chkReadOnly = new System.Windows.Forms.CheckBox();
            txtPointName = new DisplayTextbox();
            ((System.ComponentModel.ISupportInitialize)(errProvider)).BeginInit();
            this.SuspendLayout();
            // 
            // btnOk
            // 
            btnOk.Enabled = true;
            btnOk.Location = new System.Drawing.Point(98, 97);
            btnOk.TabIndex = 7;
            btnOk.Click += new System.EventHandler(btnOk_Click);
            // 
            // btnCancel
            // 
            btnCancel.Location = new System.Drawing.Point(179, 97);
            btnCancel.TabIndex = 8;
            // 
            // label1
            // 
            label1.AutoSize = true;
            label1.Location = new System.Drawing.Point(14, 9);
            label1.Name = "label1";
            label1.Size = new System.Drawing.Size(61, 13);
            label1.TabIndex = 0;
            label1.Text = "Point &Name";
            // 
            // chkReadOnly
            // 
            chkReadOnly.AutoSize = true;
            chkReadOnly.Location = new System.Drawing.Point(17, 66);
            chkReadOnly.Name = "chkReadOnly";
            chkReadOnly.Size = new System.Drawing.Size(74, 17);
            chkReadOnly.TabIndex = 6;
            chkReadOnly.Text = "Read only";
            chkReadOnly.UseVisualStyleBackColor = true;
            // 
            // txtPointName
            // 
            txtPointName.CharactersController = null;
            txtPointName.EditingControlDataGridView = null;
            txtPointName.EditingControlFormattedValue = "";
            txtPointName.EditingControlRowIndex = 0;
            txtPointName.EditingControlValueChanged = false;
            txtPointName.Location = new System.Drawing.Point(17, 28);
            txtPointName.Margin = new System.Windows.Forms.Padding(3, 5, 3, 3);
            txtPointName.Name = "txtPointName";
            txtPointName.ShowError = true;
            txtPointName.Size = new System.Drawing.Size(237, 21);
            txtPointName.TabIndex = 1;
            txtPointName.TextChanged += new System.EventHandler(txtPointName_TextChanged);
            // 
            // DateTimePointEditor
            // 
            AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            ClientSize = new System.Drawing.Size(285, 132);
            Controls.Add(txtPointName);
            Controls.Add(label1);
            Controls.Add(chkReadOnly);
            Name = "DateTimePointEditor";
            StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            Text = "Edit DateTime point";
            Controls.SetChildIndex(chkReadOnly, 0);
            Controls.SetChildIndex(label1, 0);
            Controls.SetChildIndex(txtPointName, 0);
            Controls.SetChildIndex(btnOk, 0);
            Controls.SetChildIndex(btnCancel, 0);
            ((System.ComponentModel.ISupportInitialize)(errProvider)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.CheckBox chkReadOnly;
        private DisplayTextbox txtPointName; 

    }
}
