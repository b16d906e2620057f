/*
 * Models a serializable schedule event with a begin and end time, an integer value, a group and a
 * list of ids. Equality compares begin, end, value and id membership but not group. CompareTo
 * orders events by group first and then by begin time to the second.
 */
using System;
using System.Drawing.Drawing2D; 
using System.Collections;
using JALBERIO.Common.Types;

namespace JALBERIO.UI.Editors.Items.Schedulers
{
	#region enum OccupancyValues
	/// <summary>
	/// Members without explicit values number from zero, so Occupied is 0 through StandBy at 3;
	/// Invalid is fixed at 255.
	/// </summary>
	enum OccupancyValues {Occupied, Unoccupied, ByPass, StandBy, Invalid=255};
	#endregion

	#region public class SchedEvent
	[Serializable]
	public class SchedEvent : IComparable
	{

		#region private fields
		private int pValue = 0;
		/// <summary>
		/// Defaults to 1; only the group constructor and the copy constructor change it, and the
		/// Group property is read-only.
		/// </summary>
		private int group=1;
		private System.DateTime pdateBegin = System.DateTime.MinValue;
		private System.DateTime pdateEnd = System.DateTime.MinValue;

		/// <summary>
		/// Public and mutable; the constructors that take an id list keep the caller's list itself,
		/// so later changes to it show here, while the copy constructor fills a new list.
		/// </summary>
		public ArrayList IdArray = new ArrayList();

		#endregion

		#region Constructors
		// default constructor
		public SchedEvent()
		{
		}
		// copy constructor
		public SchedEvent(SchedEvent originalSchedEvent)
		{
			// The copy takes begin, end, value, ids and group.
			group = originalSchedEvent.group;
			// Rebuilding from Ticks keeps the same time but yields DateTimeKind.Unspecified.
			dateBegin = new DateTime(originalSchedEvent.dateBegin.Ticks);
			dateEnd = new DateTime(originalSchedEvent.dateEnd.Ticks);
			Value = originalSchedEvent.Value;
			foreach(object id in originalSchedEvent.IdArray)
			{
				IdArray.Add(id);
			}	
		}
		// Common constructor. No IDArray
		public SchedEvent(DateTime dateBegin, DateTime dateEnd, int seVal)
		{
			this.dateBegin= dateBegin;
			this.dateEnd= dateEnd ;
			this.Value = seVal ;
		}
		// Common constructor
		public SchedEvent(DateTime dateBegin, DateTime dateEnd, int seVal, ArrayList seIdArray)
		{
			this.dateBegin= dateBegin;
			this.dateEnd= dateEnd ;
			this.Value = seVal ;
			this.IdArray = seIdArray ;
		}
		// constructor with group
		public SchedEvent(DateTime dateBegin, DateTime dateEnd, int seVal, ArrayList seIdArray, int group)
		{
			this.dateBegin	= dateBegin;
			this.dateEnd	= dateEnd ;
			this.Value		= seVal ;
			this.IdArray	= seIdArray ;
			this.group		= group;
		}
		#endregion

		#region Method overrides
		/// <summary>
		/// Object.GetHashCode
		/// </summary>
		/// <returns></returns>
		public override int GetHashCode()
		{
			return pdateBegin.GetHashCode() ^ pdateEnd.GetHashCode() ^ pValue.GetHashCode() ^ IdArray.GetHashCode() ;
		}

		/// <summary>
		/// Object.Equals
		/// </summary>
		/// <param name="obj"></param>
		/// <returns></returns>
		public override bool Equals(object obj)
		{
			SchedEvent  g = obj as SchedEvent;
			if (g == null)
			{
				return false;
			}
			// Group is not compared, so events that differ only in group are equal.
			return	g.dateBegin == this.dateBegin &&
					g.dateEnd == this.dateEnd &&
					g.Value == this.Value &&
					this.hasSameIdArray(g) ;
		}

		/// <summary>
		/// Verify that ID arrays are equal
		/// </summary>
		/// <param name="se"></param>
		/// <returns></returns>
		public bool hasSameIdArray(SchedEvent se)
		{
			// Checks containment both ways without stopping early, so order and duplicates are
			// ignored: ids {1,1,2} match {2,1}. Each element is cast to int, so ids of another
			// type throw.
			bool found = true;

			foreach (int id in this.IdArray)
			{
				if (! se.IdArray.Contains( id ) )
				{
					found = false;
				}
			}
			foreach (int id in se.IdArray)
			{
				if (! this.IdArray.Contains( id ) )
				{
					found = false;
				}
			}
			return found;
		}
		#endregion

		public int Group
		{
			get  {return group; }
		}
		// property for the value
		public int Value
		{
			get {return pValue;}
			set { pValue = value;}
		}
		// property for the beginning date 
		public DateTime dateBegin
		{	get{ return pdateBegin;}
			set {pdateBegin = value;}
		}

		// property for the ending date 
		public DateTime dateEnd
		{	get{ return pdateEnd;}
			set {pdateEnd = value;}
		}

		#region IComparable
		// SchedEvent will be sorted by group, then by beginning date and time.
		public int CompareTo(Object obj)
		{
			// An argument that is not a SchedEvent throws InvalidCastException, and null throws
			// when its begin date is read.
			SchedEvent seComparee = (SchedEvent)obj ;
			DateTime yearBegin;

			yearBegin = seComparee.pdateBegin;
			int lComparerGroup;
			int lComparerYear		= this.pdateBegin.Year;
			// Each key folds the date into one number in mixed radix, taking every month as 31
			// days; milliseconds are dropped, so times within the same second compare equal.
			int lComparerMonth		= lComparerYear * 12 + this.pdateBegin.Month;
			int lComparerDay		= lComparerMonth * 31 + this.pdateBegin.Day ;
			int lComparerHour		= lComparerDay * 24 + this.pdateBegin.Hour;
			int lComparerMinute	= lComparerHour * 60 + this.pdateBegin.Minute;
			int lComparerSecond	= lComparerMinute * 60 + this.pdateBegin.Second;

			lComparerGroup = this.group;

			int lComparedYear		= yearBegin.Year;
			int lComparedMonth		= lComparedYear * 12 + yearBegin.Month;
			int lComparedDay		= lComparedMonth * 31 + yearBegin.Day ;
			int lComparedHour		= lComparedDay *24 + yearBegin.Hour;
			int lComparedMinute	= lComparedHour * 60 + yearBegin.Minute;
			int lComparedSecond	= lComparedMinute * 60 + yearBegin.Second;

			int lComparedGroup = seComparee.Group;
			int lResult;
			
			// Group decides first; begin times are compared only between events of the same group.
			if (lComparerGroup > lComparedGroup)
			{
				lResult = 1;
			}
			else if( lComparerGroup < lComparedGroup)
			{
				lResult = -1;
			}
			else
			{
				long lDiff;
				
				lDiff = (long)( lComparerSecond - lComparedSecond);

				if	( lDiff > 0 )
				{
					lResult =  1;
				}
				else if ( lDiff < 0)
				{
					lResult = -1;
				}
				else
				{
					lResult = 0;
				}
			}
			return lResult;
		}
		#endregion

		private int IdArrayToLong()
		{
			// Sums the ids as ints, e.g. ids 3 and 4 give 7; an empty list gives 0.
			int lResult = 0;
			for (int i =0; i < IdArray.Count; i++)
			{
				lResult += (int)IdArray[i];	
			}

			return lResult;
		}
	}
	#endregion

}
