namespace JALBERIO.FX.UI.LON.Control
{
    partial class ProgramIdControl
    {
        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        private System.Windows.Forms.TextBox txtFormat;
        private System.Windows.Forms.TextBox txtManufacturer;
        private System.Windows.Forms.TextBox txtDeviceClass;
        private System.Windows.Forms.TextBox txtUsage;
        private System.Windows.Forms.TextBox txtTransceiverType;
        private System.Windows.Forms.TextBox txtModelNumber;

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
            this.txtFormat = new System.Windows.Forms.TextBox();
            this.txtManufacturer = new System.Windows.Forms.TextBox();
            this.txtDeviceClass = new System.Windows.Forms.TextBox();
            this.txtUsage = new System.Windows.Forms.TextBox();
            this.txtTransceiverType = new System.Windows.Forms.TextBox();
            this.txtModelNumber = new System.Windows.Forms.TextBox();
            System.Windows.Forms.GroupBox groupProgramID = new System.Windows.Forms.GroupBox();
            groupProgramID.SuspendLayout();
            this.SuspendLayout();
            // 
            // groupID
            // 
            groupProgramID.Controls.Add(this.txtFormat);
            groupProgramID.Controls.Add(this.txtManufacturer);
            groupProgramID.Controls.Add(this.txtDeviceClass);
            groupProgramID.Controls.Add(this.txtUsage);
            groupProgramID.Controls.Add(this.txtTransceiverType);
            groupProgramID.Controls.Add(this.txtModelNumber);
            groupProgramID.Location = new System.Drawing.Point(0, 0);
            groupProgramID.Name = "groupID";
            groupProgramID.Size = new System.Drawing.Size(300, 54);
            groupProgramID.TabIndex = 0;
            groupProgramID.TabStop = false;
            groupProgramID.Text = "Program ID";
            // 
            // txtFormat
            // 
            this.txtFormat.BackColor = System.Drawing.SystemColors.InactiveBorder;
            this.txtFormat.Cursor = System.Windows.Forms.Cursors.Default;
            this.txtFormat.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtFormat.ForeColor = System.Drawing.SystemColors.ActiveCaption;
            this.txtFormat.Location = new System.Drawing.Point(15, 20);
            this.txtFormat.Name = "txtFormat";
            this.txtFormat.ReadOnly = true;
            this.txtFormat.Size = new System.Drawing.Size(20, 20);
            this.txtFormat.TabIndex = 26;
            this.txtFormat.TabStop = false;
            this.txtFormat.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            // 
            // txtManufacturer
            // 
            this.txtManufacturer.BackColor = System.Drawing.SystemColors.InactiveBorder;
            this.txtManufacturer.Cursor = System.Windows.Forms.Cursors.Default;
            this.txtManufacturer.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtManufacturer.ForeColor = System.Drawing.SystemColors.ActiveCaption;
            this.txtManufacturer.Location = new System.Drawing.Point(40, 20);
            this.txtManufacturer.Name = "txtManufacturer";
            this.txtManufacturer.ReadOnly = true;
            this.txtManufacturer.Size = new System.Drawing.Size(75, 20);
            this.txtManufacturer.TabIndex = 27;
            this.txtManufacturer.TabStop = false;
            this.txtManufacturer.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            // 
            // txtDeviceClass
            // 
            this.txtDeviceClass.BackColor = System.Drawing.SystemColors.InactiveBorder;
            this.txtDeviceClass.Cursor = System.Windows.Forms.Cursors.Default;
            this.txtDeviceClass.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtDeviceClass.ForeColor = System.Drawing.SystemColors.ActiveCaption;
            this.txtDeviceClass.Location = new System.Drawing.Point(120, 20);
            this.txtDeviceClass.Name = "txtDeviceClass";
            this.txtDeviceClass.ReadOnly = true;
            this.txtDeviceClass.Size = new System.Drawing.Size(60, 20);
            this.txtDeviceClass.TabIndex = 28;
            this.txtDeviceClass.TabStop = false;
            this.txtDeviceClass.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            // 
            // txtUsage
            // 
            this.txtUsage.BackColor = System.Drawing.SystemColors.InactiveBorder;
            this.txtUsage.Cursor = System.Windows.Forms.Cursors.Default;
            this.txtUsage.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtUsage.ForeColor = System.Drawing.SystemColors.ActiveCaption;
            this.txtUsage.Location = new System.Drawing.Point(185, 20);
            this.txtUsage.Name = "txtUsage";
            this.txtUsage.ReadOnly = true;
            this.txtUsage.Size = new System.Drawing.Size(30, 20);
            this.txtUsage.TabIndex = 29;
            this.txtUsage.TabStop = false;
            this.txtUsage.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            // 
            // txtTransceiverType
            // 
            this.txtTransceiverType.BackColor = System.Drawing.SystemColors.InactiveBorder;
            this.txtTransceiverType.Cursor = System.Windows.Forms.Cursors.Default;
            this.txtTransceiverType.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtTransceiverType.ForeColor = System.Drawing.SystemColors.ActiveCaption;
            this.txtTransceiverType.Location = new System.Drawing.Point(220, 20);
            this.txtTransceiverType.Name = "txtTransceiverType";
            this.txtTransceiverType.ReadOnly = true;
            this.txtTransceiverType.Size = new System.Drawing.Size(30, 20);
            this.txtTransceiverType.TabIndex = 30;
            this.txtTransceiverType.TabStop = false;
            this.txtTransceiverType.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            // 
            // txtModelNumber
            // 
            this.txtModelNumber.BackColor = System.Drawing.SystemColors.InactiveBorder;
            this.txtModelNumber.Cursor = System.Windows.Forms.Cursors.Default;
            this.txtModelNumber.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtModelNumber.ForeColor = System.Drawing.SystemColors.ActiveCaption;
            this.txtModelNumber.Location = new System.Drawing.Point(255, 20);
            this.txtModelNumber.Name = "txtModelNumber";
            this.txtModelNumber.ReadOnly = true;
            this.txtModelNumber.Size = new System.Drawing.Size(30, 20);
            this.txtModelNumber.TabIndex = 31;
            this.txtModelNumber.TabStop = false;
            this.txtModelNumber.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            // 
            // ProgramIdControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(groupProgramID);
            this.Name = "ProgramIdControl";
            this.Size = new System.Drawing.Size(300, 55);
            groupProgramID.ResumeLayout(false);
            groupProgramID.PerformLayout();
            this.ResumeLayout(false);

        }

        #endregion

    }
}
