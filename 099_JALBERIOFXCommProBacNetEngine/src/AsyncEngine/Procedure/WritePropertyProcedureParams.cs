using System;
using JALBERIO.BACnet.Core;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using JALBERIO.Utilities.DesignByContract;
using JALBERIO.FxCommProBACnet.Driver.BACnetServices;

namespace JALBERIO.FXCommProBacNet.Engine.AsyncEngine.Procedure
{
	/// <summary>
	/// Carries one property write for a single object: value, priority, relinquish flag, the result
	/// code and the value read back afterwards.
	/// </summary>
	internal class WritePropertyProcedureParams : ProcedureParams
	{
		#region [ Declarations ]
		
		/// <summary>
		/// BACnet object targeted by the write operation
		/// </summary>
		private ICommProObject _commProObject;
		/// <summary>
		/// Value to write on the network
		/// </summary>
		private string _newValue;
		/// <summary>
		/// Id of the property to update on the BACnet device
		/// </summary>
		private int _propertyId;
		/// <summary>
		/// Store the result of the write operation after execution
		/// </summary>
		protected Int32 _writingResultCode;

		/// <summary>
		/// New property relinquish for this write operation
		/// </summary>
		private Boolean _relinquish;

		/// <summary>
		/// Priority of the write operation
		/// </summary>
		private Int32 _priority = 8;

		/// <summary>
		/// Value specified by the field CurrentValue in the expected return of a 3-steps write operation
		/// </summary>
		private string _valueAfterWrite = String.Empty;
		#endregion

		#region [ Properties ]
		
		public bool Relinquish
		{
			get { return this._relinquish; }
			set { this._relinquish = value; }
		}

		public Int32 Priority
		{
			get { return this._priority; }
			set { this._priority = value; }
		}

		public string NewValue
		{
			get { return this._newValue; }
			set { this._newValue = value; }
		}
		public string ValueAfterWrite
		{
			get { return this._valueAfterWrite; }
			set { this._valueAfterWrite = value; }
		}
		public Int32 PropertyId
		{
			get { return this._propertyId; }
			set { this._propertyId = value; }
		}
		/// <summary>
		/// Read-only and set only through the one-argument constructor; it stays null after the
		/// parameterless one.
		/// </summary>
		public ICommProObject Object
		{
			get
			{
				return this._commProObject;
			}
		}
		#endregion
		#region [ constructor ]
		/// <summary>
		/// Constructor
		/// </summary>
		public WritePropertyProcedureParams()
		{
		}
		
		/// <summary>
		/// Constructor
		/// </summary>
		public WritePropertyProcedureParams(ICommProObject obj)
		{
			this._commProObject = obj;
		}

		#endregion
		#region ProcedureParams Members

		/// <summary>
		/// Used as the request key for duplicate detection; it throws if no object was given.
		/// </summary>
		public override int UniqueID()
		{
			return this._commProObject.UniqueIdentifier().GetHashCode();
		}

		#endregion

		#region Methods

		/// <summary>
		/// Holds the write code, or the per-property code when the write returned -118.
		/// </summary>
		public int WriteResult()
		{
			return this._writingResultCode;
		}

		public void WriteResult(Int32 error)
		{
			this._writingResultCode = error;
		}
		#endregion
	}
}
