using System;
using System.Collections;
using ComponentGo.Calendars;
using JALBERIO.UI.Editors.Items.Schedulers;
using JALBERIO.Common.Types;

namespace JALBERIO.UI.Editors.Items.Schedulers
{
	/// <summary>
	/// Contains static utility methods for helping to make 
	/// weekly schedule and day tag objects more workable.
	/// </summary>
	internal class WOCompiler
	{
		public static void AddEventsForVoidGroups(OccupancyScheduler sched, SchedEventCollection sec)
		{
			// this little piece of code ensures that groups that have no
			// schedules associated with them are added into the schedule
			// SchedEventCollection if they are checked. 
			GroupGrid grid = sched.groupGrid;
			for (int i=0; i<sched.Lines; i++)
			{
				if (grid.CountofCheckedOnRow(i) > 0 && sec.ContainsEventsInGroups(i)==false)
				{
					// Placeholder event lasting one second at midnight, 2000-01-01.
					DateTime stime = new DateTime(2000,1,1,0,0,0);
					DateTime etime = new DateTime(2000,1,1,0,0,1);
					SchedEvent we = new SchedEvent(stime,etime,1,grid.IndexOfCheckedOnRow(i),i+1);
					sec.Add(we);
					sec.SortList();					
				}
			}
		}

		/// <summary>
		/// Rounds to the minute: seconds above 30 round up, and exactly 30 rounds down. For example
		/// 10:59:45 gives 11:00. Hour 23:59:45 rolls over into the next day, since AddHours takes
		/// 24.
		/// </summary>
		public static DateTime RoundTime(DateTime dt)
		{
			int hh = dt.Hour;
			int mm = dt.Minute;
			int ss = dt.Second;
			if (ss > 30)
			{
				mm += 1;
			}
			if (mm > 59)
			{
				mm = 0;
				hh += 1;
			}
			return new DateTime(dt.Year,dt.Month,dt.Day).AddHours(hh).AddMinutes(mm);
		}


		/// <summary>
		/// Index 6 maps to bit 1 and indexes 0 to 5 map to bits 2 to 64. Only the low byte of the
		/// mask is read. For example mask 3 gives {0, 6}.
		/// </summary>
		public static ArrayList DeCalcDayMask(int inDayMask)
		{
			// this bad boy returns an arraylist of the day ints 
			// that are ON in the day mask.
			byte[] dayval = new byte[8]{2,4,8,16,32,64,1,128};
			ArrayList days = new ArrayList();
			for (int i=0; i<8; i++)
			{
				if ((unchecked((byte)inDayMask) & dayval[i]) != 0)
				{
					days.Add(i);
				}
			}				
			return days;
		}

		/// <summary>
		/// Inverse of DeCalcDayMask. Duplicate indexes are added twice, and an index outside 0 to 7
		/// throws.
		/// </summary>
		public static int CalcDayMask(ArrayList inDayMask)
		{
			byte[] dayval = new byte[8]{2,4,8,16,32,64,1,128};
			int sum = 0;
			foreach (int i in inDayMask)
			{
				sum += dayval[i];
			}
			return sum;
		}

		public static bool checkType(IType t)
		{
			string typeID = t.ID;
			if (typeID.StartsWith("SNVT_"))
			{
				typeID = typeID.Substring(5);
			}
			if (!(t is IStructType) || (typeID!="40050" && 
				typeID!="40051" && typeID!="40060" && typeID!="40061"
				&& typeID!="40070") )
			{
				return false;
			}
			return true;
		}

		public static DateTime GetTime( int year, int month, int day, int hour, int minute )
		{
			int ss=0;
			// Hour 24 becomes 23:59:59 on the same day instead of midnight of the next day.
			if (hour == 24)
			{
				ss = 59;
				hour = 23;
				minute = 59;
			}
			return new DateTime(year,month,day,hour,minute,ss);
		}
	}
}
