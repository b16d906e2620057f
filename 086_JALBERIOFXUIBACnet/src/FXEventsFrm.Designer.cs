namespace JALBERIO.FX.UI.BACnet
{
    partial class FXEventsFrm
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
            this.btnCancel = new System.Windows.Forms.Button();
            this.btnOK = new System.Windows.Forms.Button();
            this.grdFXEvent = new JALBERIO.UI.UserControls.TableDataGridView.JALBERIOGrid();
            this.pnlBackgrnd = new DevComponents.DotNetBar.PanelEx();
            this.grpMultistateValue = new System.Windows.Forms.GroupBox();
            this.grdMultistateValue = new JALBERIO.UI.UserControls.TableDataGridView.JALBERIOGrid();
            this.pnlBackgrnd.SuspendLayout();
            this.grpMultistateValue.SuspendLayout();
            this.SuspendLayout();
            // 
            // btnCancel
            // 
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Location = new System.Drawing.Point(255, 407);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(87, 23);
            this.btnCancel.TabIndex = 3;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.UseVisualStyleBackColor = true;
            // 
            // btnOK
            // 
            this.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btnOK.Location = new System.Drawing.Point(160, 407);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(87, 23);
            this.btnOK.TabIndex = 2;
            this.btnOK.Text = "OK";
            this.btnOK.UseVisualStyleBackColor = true;
            // 
            // grdFXEvent
            // 
            this.grdFXEvent.CurrentCell = null;
            this.grdFXEvent.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter;
            this.grdFXEvent.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.grdFXEvent.Location = new System.Drawing.Point(3, 3);
            this.grdFXEvent.MultiSelect = false;
            this.grdFXEvent.Name = "grdFXEvent";
            this.grdFXEvent.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            this.grdFXEvent.Size = new System.Drawing.Size(339, 260);
            this.grdFXEvent.TabIndex = 4;
            this.grdFXEvent.ValidateOnLostFocus = false;
            // 
            // pnlBackgrnd
            // 
            this.pnlBackgrnd.CanvasColor = System.Drawing.SystemColors.Control;
            this.pnlBackgrnd.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
            this.pnlBackgrnd.Controls.Add(this.btnCancel);
            this.pnlBackgrnd.Controls.Add(this.btnOK);
            this.pnlBackgrnd.Controls.Add(this.grpMultistateValue);
            this.pnlBackgrnd.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlBackgrnd.Location = new System.Drawing.Point(0, 0);
            this.pnlBackgrnd.Name = "pnlBackgrnd";
            this.pnlBackgrnd.Size = new System.Drawing.Size(345, 436);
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
            this.pnlBackgrnd.TabIndex = 5;
            // 
            // grpMultistateValue
            // 
            this.grpMultistateValue.Controls.Add(this.grdMultistateValue);
            this.grpMultistateValue.Location = new System.Drawing.Point(3, 269);
            this.grpMultistateValue.Name = "grpMultistateValue";
            this.grpMultistateValue.Size = new System.Drawing.Size(339, 132);
            this.grpMultistateValue.TabIndex = 5;
            this.grpMultistateValue.TabStop = false;
            this.grpMultistateValue.Text = "MultiStateValue object related to Event Enrollment";
            // 
            // grdMultistateValue
            // 
            this.grdMultistateValue.CurrentCell = null;
            this.grdMultistateValue.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter;
            this.grdMultistateValue.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.grdMultistateValue.Location = new System.Drawing.Point(6, 20);
            this.grdMultistateValue.MultiSelect = false;
            this.grdMultistateValue.Name = "grdMultistateValue";
            this.grdMultistateValue.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            this.grdMultistateValue.Size = new System.Drawing.Size(327, 106);
            this.grdMultistateValue.TabIndex = 6;
            this.grdMultistateValue.ValidateOnLostFocus = false;
            // 
            // FXEventsFrm
            // 
            this.AcceptButton = this.btnOK;
            this.AutoScaleDimensions = new System.Drawing.SizeF(7F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.btnCancel;
            this.ClientSize = new System.Drawing.Size(345, 436);
            this.Controls.Add(this.grdFXEvent);
            this.Controls.Add(this.pnlBackgrnd);
            this.Font = new System.Drawing.Font("Verdana", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FXEventsFrm";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "...";
            this.pnlBackgrnd.ResumeLayout(false);
            this.grpMultistateValue.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.Button btnOK;
        private JALBERIO.UI.UserControls.TableDataGridView.JALBERIOGrid grdFXEvent;
        private DevComponents.DotNetBar.PanelEx pnlBackgrnd;
        private System.Windows.Forms.GroupBox grpMultistateValue;
        private JALBERIO.UI.UserControls.TableDataGridView.JALBERIOGrid grdMultistateValue;
    }
}
