namespace JALBERIO.FX.UI.BACnet
{
    partial class CheckMissingLinkFrm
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
            this.pnlBackgrnd = new DevComponents.DotNetBar.PanelEx();
            this.picWarning = new System.Windows.Forms.PictureBox();
            this.lblWarning = new System.Windows.Forms.Label();
            this.btnOK = new System.Windows.Forms.Button();
            this.grdMissingLink = new JALBERIO.UI.UserControls.TableDataGridView.JALBERIOGrid();
            this.pnlBackgrnd.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.picWarning)).BeginInit();
            this.SuspendLayout();
            // 
            // pnlBackgrnd
            // 
            this.pnlBackgrnd.CanvasColor = System.Drawing.SystemColors.Control;
            this.pnlBackgrnd.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
            this.pnlBackgrnd.Controls.Add(this.picWarning);
            this.pnlBackgrnd.Controls.Add(this.lblWarning);
            this.pnlBackgrnd.Controls.Add(this.btnOK);
            this.pnlBackgrnd.Controls.Add(this.grdMissingLink);
            this.pnlBackgrnd.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlBackgrnd.Location = new System.Drawing.Point(0, 0);
            this.pnlBackgrnd.Name = "pnlBackgrnd";
            this.pnlBackgrnd.Size = new System.Drawing.Size(393, 397);
            // 
            // 
            // 
            this.pnlBackgrnd.Style.Alignment = System.Drawing.StringAlignment.Center;
            this.pnlBackgrnd.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground;
            this.pnlBackgrnd.Style.BackColor2.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2;
            this.pnlBackgrnd.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine;
            this.pnlBackgrnd.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
            this.pnlBackgrnd.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemText;
            this.pnlBackgrnd.Style.GradientAngle = 90;
            this.pnlBackgrnd.TabIndex = 3;
            // 
            // picWarning
            // 
            this.picWarning.Location = new System.Drawing.Point(3, 6);
            this.picWarning.Name = "picWarning";
            this.picWarning.Size = new System.Drawing.Size(16, 16);
            this.picWarning.TabIndex = 6;
            this.picWarning.TabStop = false;
            // 
            // lblWarning
            // 
            this.lblWarning.AutoSize = true;
            this.lblWarning.Location = new System.Drawing.Point(22, 7);
            this.lblWarning.Name = "lblWarning";
            this.lblWarning.Size = new System.Drawing.Size(19, 13);
            this.lblWarning.TabIndex = 5;
            this.lblWarning.Text = "...";
            // 
            // btnOK
            // 
            this.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btnOK.Location = new System.Drawing.Point(303, 369);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(87, 23);
            this.btnOK.TabIndex = 4;
            this.btnOK.Text = "OK";
            this.btnOK.UseVisualStyleBackColor = true;
            // 
            // grdMissingLink
            // 
            this.grdMissingLink.CurrentCell = null;
            this.grdMissingLink.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter;
            this.grdMissingLink.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.grdMissingLink.Location = new System.Drawing.Point(3, 27);
            this.grdMissingLink.MultiSelect = false;
            this.grdMissingLink.Name = "grdMissingLink";
            this.grdMissingLink.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            this.grdMissingLink.Size = new System.Drawing.Size(387, 336);
            this.grdMissingLink.TabIndex = 3;
            this.grdMissingLink.ValidateOnLostFocus = false;
            // 
            // CheckMissingLinkFrm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(7F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(393, 397);
            this.Controls.Add(this.pnlBackgrnd);
            this.Font = new System.Drawing.Font("Verdana", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.MinimumSize = new System.Drawing.Size(346, 288);
            this.Name = "CheckMissingLinkFrm";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Check missing link";
            this.pnlBackgrnd.ResumeLayout(false);
            this.pnlBackgrnd.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.picWarning)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        private DevComponents.DotNetBar.PanelEx pnlBackgrnd;
        private JALBERIO.UI.UserControls.TableDataGridView.JALBERIOGrid grdMissingLink;
        private System.Windows.Forms.Button btnOK;
        private System.Windows.Forms.Label lblWarning;
        private System.Windows.Forms.PictureBox picWarning;
    }
}
