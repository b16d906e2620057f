/*
 * A Windows Forms base control for one step of an Express workflow that hands its commit and
 * rollback work to whoever subscribes to its Commit and RollBack events. CommitAction and
 * RollbackAction build CfmEventArgs through overridable factories, raise the matching event, and
 * send any CfmException to pManageException for display. HandleEvent relays progress reports to
 * ActionCommitting subscribers. Derived steps override the virtual members to set the title, the
 * step type and the event arguments.
 */
using System;
using System.Windows.Forms;


using JALBERIO;
using JALBERIO.Utilities.Workflows;
using JALBERIO.UI.Controls;
using JALBERIO.UI;

namespace JALBERIO.FXBuilder.Plugins.Express.UI.Workflow
{
	public partial class BaseStep : UserControl,  IStep<Server.ExpressContext>, IWorkflowProgressHandler, Server.IConfigurableMethodStep
	{
		#region Constructor
		public BaseStep()
		{
			// These styles are set before InitializeComponent; double buffering with all painting
			// in WM_PAINT reduces flicker when the control redraws on resize.
			this.SetStyle
				(
					   ControlStyles.UserPaint 
					 | ControlStyles.ResizeRedraw 
					 | ControlStyles.AllPaintingInWmPaint 
					 | ControlStyles.DoubleBuffer
					, true
				);



			InitializeComponent();
			// Title returns this caption, so derived steps replace it by assigning m_Caption.
			m_Caption = "Generic Step";
		}
		#endregion



		#region Events
		private event EventHandler<Server.CfmEventArgs> m_CFM_Commit;
		private event EventHandler<Server.CfmEventArgs> m_CFM_RollBack;

		/// <summary>
		/// This is an explicit implementation, so callers can subscribe only through an
		/// IConfigurableMethodStep reference.
		/// </summary>
		event EventHandler<Server.CfmEventArgs> JALBERIO.FXBuilder.Plugins.Express.Server.IConfigurableMethodStep.Commit
		{
			add    { this.m_CFM_Commit   += value; }
			remove { this.m_CFM_Commit   -= value; }
		}

		event EventHandler<Server.CfmEventArgs> JALBERIO.FXBuilder.Plugins.Express.Server.IConfigurableMethodStep.RollBack
		{
			add    { this.m_CFM_RollBack += value; }
			remove { this.m_CFM_RollBack -= value; }
		}
		#endregion

		#region Properties

		public virtual Server.eStepType          StepType        { get { return Server.eStepType.Interface; } }

		#endregion





		#region Implementation of IStepAdded

		public virtual bool IsNextEnabled {
			get { return true; }
		}

		public virtual string Title {
			get { return m_Caption; }
		}

		public virtual bool CommitAction(Server.ExpressContext receiver)
		{
			bool z = false;

			try
			{
				// A derived step can override the factory to hand handlers its own argument type.
				Server.CfmEventArgs e = DoCreateCommitEventArgs(); 
				
				// The null check avoids a NullReferenceException when nobody has subscribed.
				if (m_CFM_Commit != null) { this.m_CFM_Commit(this, e); }

				// The result is whatever the handlers left in ActionDone. Only CfmException is
				// caught; any other exception reaches the caller.
				z = e.ActionDone;
			}
			catch (Server.CfmException ex)
			{
				pManageException(ex);
			}

			return z;
		}


		public virtual void LoadData(Server.ExpressContext data)
		{
		
		}

		public Server.ExpressContext RollbackAction(Server.ExpressContext receiver)
		{
			try
			{
				Server.CfmEventArgs e = DoCreateRollBackEventArgs(); 
				if (m_CFM_RollBack != null)
				{
					this.m_CFM_RollBack(this, e);
				}

				bool z = e.ActionDone;
			}
			catch (Server.CfmException ex)
			{
				pManageException(ex);
			}

			// The same context comes back whether or not the rollback handlers succeeded.
			return receiver;
		}

		#endregion

		#region Implementation of IWorkflowProgressHandler
		public void HandleEvent(string msg, int percent)
		{
			if (this.m_actionCommitting != null)
			{
				// The arguments are passed to ProgressEventsArgs as percent first, then message.
				this.m_actionCommitting(this, new ProgressEventsArgs(percent, msg));
			}
		}
		#endregion


		#region Fields
		protected string m_Caption = null;
		#endregion

		#region Implementation of IStep<ExpressContext>
		private event EventHandler<ProgressEventsArgs> m_actionCommitting;
		

		event EventHandler<ProgressEventsArgs> IStep<JALBERIO.FXBuilder.Plugins.Express.Server.ExpressContext>.ActionCommitting
		{
			add    { this.m_actionCommitting += value; }
			remove { this.m_actionCommitting -= value; }
		}

		private event EventHandler m_ForceValidate;

		event EventHandler IStep<JALBERIO.FXBuilder.Plugins.Express.Server.ExpressContext>.ForceValidate
		{
			add    { this.m_ForceValidate += value; }
			remove { this.m_ForceValidate -= value; }
		}

		
		#endregion

		#region Protected Methods
		/// <summary>
		/// The caller's sender is passed on unchanged.
		/// </summary>
		protected void OnForceValidation(object sender, EventArgs args)
		{
			if (this.m_ForceValidate != null)
			{
				this.m_ForceValidate(sender, args);
			}
		}

		protected virtual Server.CfmEventArgs DoCreateCommitEventArgs()
		{
			return new Server.CfmEventArgs();
		}

		protected virtual Server.CfmEventArgs DoCreateRollBackEventArgs()
		{
			return new Server.CfmEventArgs();
		}
		#endregion




		private void pManageException(Exception ex)
		{
			Server.CfmException cfmEx = ex as Server.CfmException;
			if (cfmEx != null)
			{
				// A warning shows only a message box and returns, skipping the exception dialog.
				if (cfmEx.IsWarning == true)
				{
					System.Windows.Forms.MessageBox.Show(cfmEx.Message, "Warning", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
					return;
				}
			} 
			
			ExceptionDialog dlg = new ExceptionDialog(); 
			dlg.Exception = ex; 
			// The dialog is modal and owned by this control.
			dlg.ShowDialog(this); 
		}
	}
}
