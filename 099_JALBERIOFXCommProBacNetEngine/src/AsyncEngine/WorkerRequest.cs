/*
 * Wraps a procedure, its type, its parameters and its priority as one unit of work for the worker
 * queue. CompareTo orders requests by priority. Equals matches a key built from the parameters'
 * UniqueID together with the priority.
 */
using System;

namespace JALBERIO.FXCommProBacNet.Engine.AsyncEngine
{
	/// <summary>
	/// represents a procedure execution request to the worker async
	/// </summary>
	public class WorkerRequest : IComparable
	{
		#region Declarations
		protected IProcedure _procedure;
		protected ProcedureType _procedureType;
		protected ProcedureParams _parameters;
		protected Int32 _priority;
		protected Int32 _hash;
		protected RequestKey _Key;

		#endregion

		#region [ constructor ]
		/// <summary>
		/// Constructor
		/// </summary>
		public WorkerRequest(IProcedure procedure, ProcedureType type, ProcedureParams pars, Int32 prio)
		{
			this._procedure = procedure;
			this._procedureType = type;
			this._parameters = pars;
			this._priority = prio;
			// Cached once from the inherited GetHashCode, because this class does not override it.
			this._hash = this.GetHashCode();
			// Must run after _parameters is assigned, since CreateKey calls UniqueID on it; a null
			// pars throws here.
			this._Key = this.CreateKey();
		}
		#endregion

		#region IComparable Members
		/// <summary>
		/// implement IComparable interface, in other words methode to sort object
		/// </summary>
		public Int32 CompareTo(object obj)
		{
			if (obj is WorkerRequest)
			{
				// An identical cached hash is treated as the same request and returns 0 without
				// comparing priority.
				if (this.HashCode != ((WorkerRequest)obj).HashCode)
				{
					WorkerRequest otherRequest = (WorkerRequest)obj;

					// For example, priority 1 against 5 gives a negative result, so this request
					// orders before the other.
					Int32 returnValue = this.Priority.CompareTo(otherRequest.Priority);
					return returnValue;
				}
				else
				{
					return 0;
				}
			}
			else
			{
				throw new ArgumentException("Compared object isn't a WorkerRequest object.");
			}
		}

		#endregion


		public IProcedure Procedure
		{
			get
			{
				return this._procedure;
			}
		}
		public ProcedureType ProcedureType
		{
			get
			{
				return this._procedureType;
			}
		}
		public ProcedureParams ProcedureParameters
		{
			get
			{
				return this._parameters;
			}
		}
		public Int32 Priority
		{
			get
			{
				return this._priority;
			}
		}
		public Int32 HashCode
		{
			get
			{
				return this._hash;
			}
		}

		public RequestKey Key 
		{
			get 
			{ 
				return this._Key; 
			} 
		}

		public Boolean Equals(WorkerRequest Request)
		{
			Boolean returnValue = false;
			// Compares the key of this request with the key of the other request.
			if (this.Key.Equals(Request.Key) && this.Priority == Request.Priority)
			{
				returnValue = true;
			}
			return returnValue;
		}


		public Boolean Contains(Int32 ObjectNumber)
		{
			return this._Key.Matches(ObjectNumber);
		}

		
		
		#region private Methods
		private RequestKey CreateKey()
		{
			return new RequestKey(this._parameters.UniqueID());
		}
		#endregion
	}
}
