/*
 * Read-only result passed with the worker's ResultEvent: which procedure ran, whether it completed
 * or was cancelled, whether it succeeded, and its parameters.
 */
using System;

namespace JALBERIO.FXCommProBacNet.Engine.AsyncEngine
{
	public class WorkerEventArgs : EventArgs
	{
		private ProcedureType _procedureType;
		private ProcedureResult _result;
		private ProcedureStatus _status;
		private ProcedureParams _ProcedureParam;

		public WorkerEventArgs(ProcedureType procType, ProcedureStatus status, ProcedureResult res,ProcedureParams pars)
		{
			this._procedureType = procType;
			this._status = status;
			this._result = res;
			// This is the request's own params object, so results a procedure stored in it reach
			// the handler.
			this._ProcedureParam = pars;
		}
		public ProcedureType ProcedureType
		{
			get { return this._procedureType; }
		}
		public ProcedureResult Result
		{
			get { return this._result; }
		}
		public ProcedureStatus Status
		{
			get { return this._status; }
		}
		public ProcedureParams ProcedureParam
		{
			get { return this._ProcedureParam; }
		}
	}
}
