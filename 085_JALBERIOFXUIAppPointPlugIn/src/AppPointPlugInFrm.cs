/*
 * Hosts the two point grids and the OK, Cancel and Apply buttons. The constructor stores the
 * plug-in server and hides the buttons until a caller calls ShowHideButtons(true). On load, the
 * form shows a wait cursor and raises OnPluginFormLoaded. OK commits any open cell edit in both
 * grids, then calls ApplyChanges(false) and closes with OK.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace JALBERIO.FX.UI.AppPointPlugIn
{
	/// <summary>
	/// The Application Points window: the points sent to the supervisor and the device points, each in
	/// a TreeGrid on its tab; OK and Apply commit the edits to the plug-in server.
	/// </summary>
	public partial class AppPointPlugInFrm : Form
	{
		private AppPointPlugInSvr m_oSvr = null;

		public event EventHandler OnPluginFormLoaded;
		public event FormClosedEventHandler OnPluginFormClosed;

		public AppPointPlugInFrm(AppPointPlugInSvr oSvr)
		{
			m_oSvr = oSvr;
			InitializeComponent();
			// Starts with the buttons hidden.
			ShowHideButtons(false);
		}

		public TreeGrid SupervisorGrid
		{
			get { return this.supervisorGrid; }
		}

		public TreeGrid InternalGrid
		{
			get { return this.internalGrid; }
		}

		public void ShowHideButtons(bool bShow)
		{
			this.btnOk.Visible = bShow;
			this.btnCancel.Visible = bShow;
			this.btnApply.Visible = bShow;
		}

		public void RemoveSupervisorTab()
		{
			this.tabControl.TabPages.Remove(this.tabSupervisor);
		}

		public void SetCursor(Cursor oCursor)
		{
			this.Cursor = oCursor;
		}

		public void RaiseOkButtonClick()
		{
			this.btnOk.PerformClick();
		}

		public void MySuspendLayout()
		{
			this.SuspendLayout();
			this.supervisorGrid.SuspendLayout();
			this.internalGrid.SuspendLayout();
		}

		public void MyResumeLayout(bool bPerformLayout)
		{
			// Resumes in the reverse order of MySuspendLayout: the grids first, then the form.
			this.internalGrid.ResumeLayout(bPerformLayout);
			this.supervisorGrid.ResumeLayout(bPerformLayout);
			this.ResumeLayout(bPerformLayout);
		}

		private void AppPointPlugInFrm_Load(object sender, EventArgs e)
		{
			// This form never resets the wait cursor; SetCursor is how a caller restores it.
			this.Cursor = Cursors.WaitCursor;
			if (OnPluginFormLoaded != null)
				OnPluginFormLoaded(this, e);
		}

		private void AppPointPlugInFrm_FormClosed(object sender, FormClosedEventArgs e)
		{
			if (OnPluginFormClosed != null)
				OnPluginFormClosed(this, e);
		}

		private void btnOk_Click(object sender, EventArgs e)
		{
			// Committing first makes a cell still being edited reach its item before ApplyChanges
			// reads the changes.
			this.supervisorGrid.CommitEdit(DataGridViewDataErrorContexts.Commit);
			this.internalGrid.CommitEdit(DataGridViewDataErrorContexts.Commit);
			m_oSvr.ApplyChanges(false);
			// Setting DialogResult closes a form shown with ShowDialog.
			this.DialogResult = DialogResult.OK;
		}

		private void btnApply_Click(object sender, EventArgs e)
		{
			// Passes true, where OK passes false, and leaves the window open.
			m_oSvr.ApplyChanges(true);
		}

		private void btnCancel_Click(object sender, EventArgs e)
		{
			this.DialogResult = DialogResult.Cancel;
		}
	}
}
