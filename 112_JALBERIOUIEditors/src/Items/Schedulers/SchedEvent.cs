/*
 * Holds one schedule event: begin and end times, an integer value used as the status, and a list
 * of IDs whose first entry selects the calendar row.
 */
using System;
using System.Collections;

namespace JALBERIO.UI.Editors.Items.Schedulers
{
	internal class SchedEvent
	{
		#region Fields

		internal DateTime dateBegin;
		internal DateTime dateEnd;
		internal ArrayList IdArray;
		internal int Value;

		#endregion

		#region Constructors

		public SchedEvent(DateTime dBegin, DateTime dEnd, int Val, ArrayList ID)
		{
			
			this.dateBegin = dBegin;
			this.dateEnd = dEnd;
			// Stores a shallow copy of the list, so later changes to the caller's list do not
			// affect the event; `ID` must not be null.
			this.IdArray = ID.Clone() as ArrayList;
			this.Value = Val;
		}
		public SchedEvent(DateTime dBegin, DateTime dEnd, int Val)
		{
			
			this.dateBegin = dBegin;
			this.dateEnd = dEnd;
			this.IdArray = new ArrayList();
			this.Value = Val;
		}
		#endregion

		
			


	}
}
