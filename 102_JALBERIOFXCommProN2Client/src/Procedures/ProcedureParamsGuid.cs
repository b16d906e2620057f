/*
 * Extends ProcedureParams with a Guid key that a constructor sets once, together with an optional
 * timeout and retry count, and that UniqueKey then exposes read-only; the constructors without a
 * timeout use the ProcedureParams parameterless constructor.
 */
using System;
using JALBERIO.CommPro;
using JALBERIO.FXCommProN2.Server.Interfaces;

namespace JALBERIO.FXCommProN2.Client.Procedures
{
	public class ProcedureParamsGuid : ProcedureParams
	{
		#region Fields

		protected System.Guid _uniqueKey;

		#endregion

		#region Ctors

		public ProcedureParamsGuid(System.Guid g)
		{
			this._uniqueKey = g;
		}

		public ProcedureParamsGuid()
		{
			this._uniqueKey = new System.Guid();
		}

		public ProcedureParamsGuid(int timeout, System.Guid g)
			: base(timeout)
		{
			this._uniqueKey = g;
		}

		public ProcedureParamsGuid(int timeout, int numberOfRetries, System.Guid g)
			: base(timeout, numberOfRetries)
		{
			this._uniqueKey = g;
		}

		#endregion

		#region Properties

		public System.Guid UniqueKey
		{
			get { return _uniqueKey; }
		}

		#endregion
	}
}
