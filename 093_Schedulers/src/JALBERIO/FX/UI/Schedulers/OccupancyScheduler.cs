/*
 * Holds the data a weekly occupancy scheduler works with. SchedEvent is a valued time interval
 * tagged with a group and a list of integer ids, and it sorts by group and then begin time.
 * WOCompiler's static helpers add a placeholder event for grid rows with checked cells but no
 * events, round times to the minute, convert between day-index lists and a bit mask, and test
 * whether a type is accepted. CSchedulerValues and EventValues expose arrays of values through
 * IValues.
 */
using System;
using JALBERIO;
using JALBERIO.FX;
using JALBERIO.FX.UI;
using JALBERIO.Common.Types;
using System.Windows.Forms;
using System.Collections;
using System.Text.RegularExpressions;
using ComponentGo.Calendars ;

namespace JALBERIO.FX.UI.Schedulers
{
	public class SchedulerException : System.Exception
	{
		public SchedulerException (string msg)
			: base (msg)
		{

		}
	}
internal class WOCompiler
{
	public static void AddEventsForVoidGroups (OccupancyScheduler sched, SchedEventCollection sec)
	{
		GroupGrid gg = sched.groupGrid;
		
		for (int i=0; i<sched.Lines; i++)
		{		
			// Only rows with at least one checked cell and no events get a placeholder. It spans
			// one second at a fixed time and has value 1. Its group is i+1, so row 0 becomes group
			// 1. The collection is re-sorted after each add so it stays in order.
			if ((gg.CountofCheckedOnRow (i) > 0) && (!sec.ContainsEventsInGroups (i)))
			{				
				DateTime dtmBeg = new DateTime (2000, 1, 1, 0, 0, 0);
				DateTime dtmEnd = new DateTime (2000, 1, 1, 0, 0, 1);
				SchedEvent se = new SchedEvent (dtmBeg, dtmEnd, 1, gg.IndexOfCheckedOnRow(i), i+1);
				sec.Add (se);
				sec.SortList ();
			}
		}
	}
	
	/// <summary>
	/// Seconds above 30 push the minute up, and exactly 30 does not; seconds are then dropped. For
	/// example, 10:59:45 gives m=60, which wraps to 11:00. At 23:59:45, h becomes 24, and AddHours
	/// rolls the result to midnight of the next day.
	/// </summary>
	public static DateTime RoundTime (DateTime dt)
	{
		// round up 
		int h = dt.Hour;
		int m = dt.Minute;
		int s = dt.Second;
		if (s > 30)
			m++;
		if (m > 59)
		{
			m = 0;
			h ++;
		}

		return new DateTime (dt.Year, dt.Month, dt.Day, 0, 0, 0).AddHours (h).AddMinutes (m);
	}

	/// <summary>
	/// Index i maps to the bit bMask[i]: indexes 0 to 5 use bits 2 to 64, index 6 uses bit 1 and
	/// index 7 uses bit 128. Only the low byte of the input is read. For example, a mask of 3
	/// yields [0, 6].
	/// </summary>
	public static ArrayList DeCalcDayMask (int inDayMask)
	{
		byte[] bMask = new byte[8] {2, 4, 8, 16, 32, 64, 1, 128};
		ArrayList list = new ArrayList();

		for (int i = 0; i < 8; i++)
		{
			if ((((byte) inDayMask) & bMask[i]) != 0)
			{
				list.Add (i);
			}
		}
		return list;
	}
	/// <summary>
	/// This is the inverse of DeCalcDayMask. Each entry must be an int from 0 to 7, or the array
	/// index throws. A duplicate index adds its bit twice.
	/// </summary>
	public static int CalcDayMask (ArrayList inDayMask)
	{
		byte[] bMask = new byte[8] {2, 4, 8, 16, 32, 64, 1, 128};

		int sum = 0;
		foreach (int i in inDayMask)
		{
			sum += (int) bMask[i];
		}
		return sum;
	}
	public static bool checkType (IType t)
	{
		string typeName = t.ID;
		if (typeName.StartsWith ("SNVT_"))
			typeName = typeName.Substring (5);

		return (t is IStructType && 
			(typeName == "40050" || 
			typeName == "40051" ||
			typeName == "40060" || 
			typeName == "40061" || 
			typeName == "40070"));
	}
	/// <summary>
	/// Hour 24 is mapped to 23:59:59 on the same day, so the end of a day can be expressed. Any
	/// other out-of-range part makes the DateTime constructor throw.
	/// </summary>
	public static DateTime GetTime (int year, int month, int day, int hour, int minute)
	{
		DateTime dt = new DateTime();
		int sec = 0;
		if (hour == 24)
		{
			sec = 59;
			hour = 23;
			minute = 59;
		}

		dt = new DateTime(year, month, day, hour, minute, sec);

		return dt;
	}
}
	[Serializable]
	public class SchedEvent : IComparable
	{
		private int group = 1;
		private DateTime pdateBegin = DateTime.MinValue;
		private DateTime pdateEnd = DateTime.MinValue;
		private int pValue = 0;
		public ArrayList IdArray = new ArrayList ();

		public SchedEvent ()
        {
            
		}
		/// <summary>
		/// The copy gets its own IdArray list filled with the source's items. The other
		/// constructors store the passed list itself.
		/// </summary>
		public SchedEvent (SchedEvent originalSchedEvent)
		{
			this.dateBegin = new DateTime (originalSchedEvent.dateBegin.Ticks);
			this.dateEnd = new DateTime (originalSchedEvent.dateEnd.Ticks);
			this.Value = originalSchedEvent.Value;
			this.group = originalSchedEvent.group;
            foreach (object item in originalSchedEvent.IdArray)
            {
                this.IdArray.Add(item);
            }
		}
		public SchedEvent (DateTime dateBegin, DateTime dateEnd, int seVal)
		{
			this.dateBegin = dateBegin;
			this.dateEnd = dateEnd;
			this.Value = seVal ;
		}
		public SchedEvent (DateTime dateBegin, DateTime dateEnd, int seVal, ArrayList seIdArray)
		{
			this.dateBegin = dateBegin;
			this.dateEnd = dateEnd;
			this.Value = seVal;
			this.IdArray = seIdArray;
		}
		public SchedEvent (DateTime dateBegin, DateTime dateEnd, int seVal, ArrayList seIdArray, int group)
		{
			this.dateBegin = dateBegin;
			this.dateEnd = dateEnd;
			this.Value = seVal;
			this.IdArray = seIdArray;
			this.group = group;
		}

		public override int GetHashCode () 
		{
			return pdateBegin.GetHashCode() ^ pdateEnd.GetHashCode() ^ pValue.GetHashCode () ^ IdArray.GetHashCode ();
		}

		/// <summary>
		/// obj must be a SchedEvent, because it is cast directly. The group is not compared.
		/// </summary>
		public override bool Equals (object obj)
		{
			SchedEvent se = (SchedEvent) obj;
			return (se.dateBegin == dateBegin && se.dateEnd == dateEnd && se.Value == Value && hasSameIdArray (se));
		}
		/// <summary>
		/// This compares the two lists as sets, checking containment both ways, so order and
		/// repeats don't matter: [1,1,2] matches [2,1]. Every item must be an int.
		/// </summary>
		public bool hasSameIdArray (SchedEvent se)
		{
			bool sameArray = true;
			int key;
			foreach (object k in this.IdArray)
			{
				key = (int) k;
				if (!se.IdArray.Contains (key))
					sameArray = false;
			}
			foreach (object k in se.IdArray)
			{
				key = (int) k;
				if (!this.IdArray.Contains (key))
					sameArray = false;
			}
			return sameArray;	
		}

		public int Group
		{
			get { return group; }
		}
		public int Value
		{
			get { return pValue; }
			set { pValue = value; }
		}
		public DateTime dateBegin
		{
			get{ return pdateBegin; }
			set{ pdateBegin = value; }
		}
		public DateTime dateEnd
		{
			get{ return pdateEnd; }
			set{ pdateEnd = value; }
		}

		/// <summary>
		/// Compares by group first, then by begin time
		/// </summary>
		public int CompareTo (object obj)
		{
			SchedEvent se = (SchedEvent) obj;

			DateTime dtOther = se.pdateBegin;
			int OwnGroup = this.group;
			int OwnYear = this.pdateBegin.Year;
			int OwnMonth = this.pdateBegin.Year *12 + this.pdateBegin.Month;
			int OwnDay = OwnMonth * 31  + this.pdateBegin.Day;
			int OwnHour = OwnDay *24 + this.pdateBegin.Hour;
			int OwnMin = OwnHour * 60+ this.pdateBegin.Minute;
			int OwnSec = OwnMin * 60 + this.pdateBegin.Second;

			int OtherGroup = se.Group;
			int OtherYear = dtOther.Year;
			int OtherMonth = dtOther.Year *12 + dtOther.Month;
			int OtherDay = OtherMonth * 31  + dtOther.Day;
			int OtherHour = OtherDay *24 + dtOther.Hour;
			int OtherMin = OtherHour *60 + dtOther.Minute;
			int OtherSec = OtherMin *60 + dtOther.Second;

			// The group decides first, so begin times only order events within the same group. Two
			// events in one group whose begin times share the same second compare as 0.
			if (OwnGroup > OtherGroup) return 1;
			if (OwnGroup < OtherGroup) return -1;

			long OurLongMin = OwnSec - OtherSec;
			int reswrite = 0;
			if (OurLongMin > 0) reswrite = 1;
			if (OurLongMin < 0) reswrite = -1;
			{
				return reswrite;
			}
		}
		private int IdArrayToLong ()
		{
			int result = 0;
			for (int i = 0; i < IdArray.Count; i++)
			{
				result += (int) IdArray[i];
			}
			return result;
		}

	}
	public class CSchedulerValues: IValues
	{
		IStructValue[] structValues;

		/// <summary>
		/// newValues[k] is paired with field k of the struct type. So schedType must be an
		/// IStructType with at least as many fields as newValues has rows.
		/// </summary>
		public CSchedulerValues (IType schedType, IValue[][] newValues)
		{
			IStructType structType = (IStructType) schedType;
			structValues = new IStructValue[newValues.Length];
			for (int eventIdx = 0; eventIdx < structValues.Length; eventIdx++)
			{
				structValues[eventIdx] = new CEventValue (structType.Fields[eventIdx], newValues[eventIdx]);
			}
		}
		#region IValues Members

		public IValue this[int index]
		{
			get
			{
				return structValues[index];
			}
		}

		public int Count
		{
			get
			{
				return structValues.Length;
			}
		}

		#endregion

		#region IEnumerable Members

		public IEnumerator GetEnumerator()
		{
			return structValues.GetEnumerator ();
		}

		#endregion
	}




}

/// <summary>
/// The given array is stored as it is. The indexer, Count and the enumerator all read from that
/// array.
/// </summary>
internal class EventValues : IValues
{
	private IValue[] values;

	public EventValues (IValue[] values)
	{
		this.values = values;
	}
	#region IValues Members

	public IValue this[int index]
	{
		get
		{
			return values[index];
		}
	}

	public int Count
	{
		get
		{
			return values.Length;
		}
	}

	#endregion

	#region IEnumerable Members

	public IEnumerator GetEnumerator()
	{
		return values.GetEnumerator ();
	}

	#endregion
}
