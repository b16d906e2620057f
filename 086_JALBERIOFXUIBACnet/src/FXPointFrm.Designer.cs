namespace JALBERIO.FX.UI.BACnet
{
	partial class FXPointFrm
	{
		protected override void Dispose(bool disposing)
		{
			if (disposing && (this.components != null))
			{
				this.components.Dispose();
			}
			base.Dispose(disposing);
		}

		#region Codice generato da Progettazione Windows Form

		/// <summary>
		/// Metodo necessario per il supporto della finestra di progettazione. Non modificare
		/// il contenuto del metodo con l'editor di codice.
		/// </summary>
		private void InitializeComponent()
		{
			this.btnOK = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.grdFXPoint = new JALBERIO.UI.UserControls.TableDataGridView.JALBERIOGrid();
			this.pnlBackgrnd = new DevComponents.DotNetBar.PanelEx();
			this.pnlBackgrnd.SuspendLayout();
			this.SuspendLayout();
			// 
			// btnOK
			// 
			this.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.btnOK.Location = new System.Drawing.Point(389, 440);
			this.btnOK.Name = "btnOK";
			this.btnOK.Size = new System.Drawing.Size(87, 23);
			this.btnOK.TabIndex = 1;
			this.btnOK.Text = "OK";
			this.btnOK.UseVisualStyleBackColor = true;
			// 
			// btnCancel
			// 
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.Location = new System.Drawing.Point(484, 440);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new System.Drawing.Size(87, 23);
			this.btnCancel.TabIndex = 2;
			this.btnCancel.Text = "Cancel";
			this.btnCancel.UseVisualStyleBackColor = true;
			// 
			// grdFXPoint
			// 
			this.grdFXPoint.AutoValidate = System.Windows.Forms.AutoValidate.EnablePreventFocusChange;
			this.grdFXPoint.CurrentCell = null;
			this.grdFXPoint.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter;
			this.grdFXPoint.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
			this.grdFXPoint.Location = new System.Drawing.Point(3, 3);
			this.grdFXPoint.MultiSelect = false;
			this.grdFXPoint.Name = "grdFXPoint";
			this.grdFXPoint.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
			this.grdFXPoint.Size = new System.Drawing.Size(568, 431);
			this.grdFXPoint.TabIndex = 2;
			this.grdFXPoint.ValidateOnLostFocus = false;
			// 
			// pnlBackgrnd
			// 
			this.pnlBackgrnd.CanvasColor = System.Drawing.SystemColors.Control;
			this.pnlBackgrnd.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
			this.pnlBackgrnd.Controls.Add(this.btnCancel);
			this.pnlBackgrnd.Controls.Add(this.btnOK);
			this.pnlBackgrnd.Controls.Add(this.grdFXPoint);
			this.pnlBackgrnd.Dock = System.Windows.Forms.DockStyle.Fill;
			this.pnlBackgrnd.Location = new System.Drawing.Point(0, 0);
			this.pnlBackgrnd.Name = "pnlBackgrnd";
			this.pnlBackgrnd.Size = new System.Drawing.Size(574, 468);
			this.pnlBackgrnd.Style.Alignment = System.Drawing.StringAlignment.Center;
			this.pnlBackgrnd.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground;
			this.pnlBackgrnd.Style.BackColor2.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2;
			this.pnlBackgrnd.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine;
			this.pnlBackgrnd.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
			this.pnlBackgrnd.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText;
			this.pnlBackgrnd.Style.GradientAngle = 90;
			this.pnlBackgrnd.TabIndex = 3;
			// 
			// FXPointFrm
			// 
			this.AcceptButton = this.btnOK;
			this.AutoScaleDimensions = new System.Drawing.SizeF(7F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.CancelButton = this.btnCancel;
			this.ClientSize = new System.Drawing.Size(574, 468);
			this.Controls.Add(this.pnlBackgrnd);
			this.Font = new System.Drawing.Font("Verdana", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "FXPointFrm";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "...";
			this.pnlBackgrnd.ResumeLayout(false);
			this.ResumeLayout(false);

		}

		#endregion

		private System.Windows.Forms.Button btnOK;
		private System.Windows.Forms.Button btnCancel;
		private JALBERIO.UI.UserControls.TableDataGridView.JALBERIOGrid grdFXPoint;
		private DevComponents.DotNetBar.PanelEx pnlBackgrnd;
		private JALBERIO.Common.UoM.MeasureSystem _measureSystem;
	}
}
