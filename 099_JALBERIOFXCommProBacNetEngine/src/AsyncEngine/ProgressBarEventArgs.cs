/*
 * Carries a progress value, the type of the procedure that reported it, and an optional user state
 * to progress-bar handlers. The worker builds one from each background progress report, using the
 * current request's procedure type.
 */
using System;

namespace JALBERIO.FXCommProBacNet.Engine.AsyncEngine
{
	/// <summary>
	/// event after modify the progress bar
	/// </summary>
	public class ProgressBarEventArgs : EventArgs
	{
		private int _progressBarValue;
		private ProcedureType _procedureType;
		private object _userState;

		/// <summary>
		/// Constructor
		/// </summary>
		public ProgressBarEventArgs(int val, object userState, ProcedureType s)
		{
			this._progressBarValue = val;
			this._procedureType = s;
			this._userState=userState;
		}

		/// <summary>
		/// Constructor
		/// </summary>
		public ProgressBarEventArgs(int val, ProcedureType s)
		{
			this._progressBarValue = val;
			this._procedureType = s;
			// The two-argument form leaves UserState null. Unlike the value and the type,
			// UserState has no setter, so it is fixed after construction.
			this._userState = null;
		}
		public int ProgressBarValue
		{
			get
			{
				return this._progressBarValue;
			}
			set
			{
				this._progressBarValue = value;
			}
		}
		public object UserState
		{
			get { return this._userState; }
		}
		public ProcedureType ProcedureType
		{
			get
			{
				return this._procedureType;
			}
			set
			{
				this._procedureType = value;
			}
		}
	}
}
