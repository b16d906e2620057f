using System;

namespace JALBERIO.FXCommProBacNet.Engine.AsyncEngine
{
	/// <summary>
	/// Assigned when a Worker request is enqueued in the priority queue to evaluate if a similar request has been already sent to the queue to avoid useless network pings
	/// </summary>
	public class RequestKey
	{
		#region [ Declarations ]

		private Int32 _objectNumber;
		#endregion

		#region [ constructor ]
		/// <summary>
		/// Constructor
		/// </summary>
		public RequestKey() { }
		/// <summary>
		/// Constructor
		/// </summary>
		public RequestKey(Int32 num) { this._objectNumber = num; }

		#endregion

		#region [ properties ]
		/// <summary>
		/// Returns the unique object number of the request
		/// </summary>
		public Int32 ObjectNumber
		{
			get { return this._objectNumber; }
		}
		#endregion

		#region Methods
		/// <summary>
		/// Return true if and only if the given object number matches the one of the request
		/// </summary>
		/// <param name="objectNumber"></param>
		/// <returns>true if equals objectNumber, false otherwise</returns>
		public Boolean Matches(Int32 objectNumber)
		{
			if (objectNumber != this._objectNumber) return false;
			return true;
		}

		/// <summary>
		/// Two keys are equal when their object numbers are equal
		/// </summary>
		public override Boolean Equals(object obj)
		{
			Boolean returnValue = false;
			RequestKey otherKey = obj as RequestKey;
			if (otherKey != null && this._objectNumber == otherKey.ObjectNumber)
			{
				returnValue = true;
			}
			return returnValue;
		}

		/// <summary>
		/// Returns the reference hash, so keys that are equal by number can still hash differently
		/// in hashed collections.
		/// </summary>
		public override Int32 GetHashCode()
		{
			return base.GetHashCode();
		}

		#endregion
	}
}
