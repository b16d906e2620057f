namespace JALBERIO.FX.UI.AppPointPlugIn
{
	partial class AppPointPlugInFrm
	{
		private System.ComponentModel.IContainer components = null;

		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		private void InitializeComponent()
		{
			this.tabControl = new System.Windows.Forms.TabControl();
			this.tabSupervisor = new System.Windows.Forms.TabPage();
			this.supervisorGrid = new JALBERIO.FX.UI.AppPointPlugIn.TreeGrid();
			this.tabInternal = new System.Windows.Forms.TabPage();
			this.internalGrid = new JALBERIO.FX.UI.AppPointPlugIn.TreeGrid();
			this.pnlButtons = new System.Windows.Forms.Panel();
			this.btnOk = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.btnApply = new System.Windows.Forms.Button();
			this.tabControl.SuspendLayout();
			this.tabSupervisor.SuspendLayout();
			this.tabInternal.SuspendLayout();
			this.pnlButtons.SuspendLayout();
			this.SuspendLayout();
			//
			// tabControl
			//
			this.tabControl.Controls.Add(this.tabSupervisor);
			this.tabControl.Controls.Add(this.tabInternal);
			this.tabControl.Dock = System.Windows.Forms.DockStyle.Fill;
			this.tabControl.Name = "tabControl";
			this.tabControl.SelectedIndex = 0;
			//
			// tabSupervisor
			//
			this.tabSupervisor.Controls.Add(this.supervisorGrid);
			this.tabSupervisor.Name = "tabSupervisor";
			this.tabSupervisor.Text = "Supervisor";
			//
			// supervisorGrid
			//
			this.supervisorGrid.Dock = System.Windows.Forms.DockStyle.Fill;
			this.supervisorGrid.Name = "supervisorGrid";
			//
			// tabInternal
			//
			this.tabInternal.Controls.Add(this.internalGrid);
			this.tabInternal.Name = "tabInternal";
			this.tabInternal.Text = "Internal";
			//
			// internalGrid
			//
			this.internalGrid.Dock = System.Windows.Forms.DockStyle.Fill;
			this.internalGrid.Name = "internalGrid";
			//
			// pnlButtons
			//
			this.pnlButtons.Controls.Add(this.btnOk);
			this.pnlButtons.Controls.Add(this.btnCancel);
			this.pnlButtons.Controls.Add(this.btnApply);
			this.pnlButtons.Dock = System.Windows.Forms.DockStyle.Bottom;
			this.pnlButtons.Size = new System.Drawing.Size(680, 40);
			this.pnlButtons.Name = "pnlButtons";
			//
			// btnOk
			//
			this.btnOk.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right;
			this.btnOk.Location = new System.Drawing.Point(420, 8);
			this.btnOk.Name = "btnOk";
			this.btnOk.Size = new System.Drawing.Size(75, 23);
			this.btnOk.Text = "OK";
			this.btnOk.Click += new System.EventHandler(this.btnOk_Click);
			//
			// btnCancel
			//
			this.btnCancel.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right;
			this.btnCancel.Location = new System.Drawing.Point(505, 8);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new System.Drawing.Size(75, 23);
			this.btnCancel.Text = "Cancel";
			this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
			//
			// btnApply
			//
			this.btnApply.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right;
			this.btnApply.Location = new System.Drawing.Point(590, 8);
			this.btnApply.Name = "btnApply";
			this.btnApply.Size = new System.Drawing.Size(75, 23);
			this.btnApply.Text = "Apply";
			this.btnApply.Click += new System.EventHandler(this.btnApply_Click);
			//
			// AppPointPlugInFrm
			//
			this.AcceptButton = this.btnOk;
			this.CancelButton = this.btnCancel;
			this.ClientSize = new System.Drawing.Size(680, 480);
			this.Controls.Add(this.tabControl);
			this.Controls.Add(this.pnlButtons);
			this.ControlBox = false;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "AppPointPlugInFrm";
			this.ShowInTaskbar = false;
			this.Text = "Application Points";
			this.Load += new System.EventHandler(this.AppPointPlugInFrm_Load);
			this.FormClosed += new System.Windows.Forms.FormClosedEventHandler(this.AppPointPlugInFrm_FormClosed);
			this.tabControl.ResumeLayout(false);
			this.tabSupervisor.ResumeLayout(false);
			this.tabInternal.ResumeLayout(false);
			this.pnlButtons.ResumeLayout(false);
			this.ResumeLayout(false);
		}

		private System.Windows.Forms.TabControl tabControl;
		private System.Windows.Forms.TabPage tabSupervisor;
		private System.Windows.Forms.TabPage tabInternal;
		private JALBERIO.FX.UI.AppPointPlugIn.TreeGrid supervisorGrid;
		private JALBERIO.FX.UI.AppPointPlugIn.TreeGrid internalGrid;
		private System.Windows.Forms.Panel pnlButtons;
		private System.Windows.Forms.Button btnOk;
		private System.Windows.Forms.Button btnCancel;
		private System.Windows.Forms.Button btnApply;
	}
}
