/*
 * Holds a typed, serializable list of SchedEvent items and rewrites it between two shapes.
 * Optimize folds events with identical begin, end and Value into one event carrying all their ids.
 * DeOptimize expands every event back into single-id events in a new collection. Pack merges
 * neighbouring events whose gap is within the collection's distance and whose Value and id lists
 * match, so its result depends on list order, which SortList sets. RemoveFakeEvents drops
 * duplicates, and Clone makes a deep copy through a binary serialization round trip.
 */
using System;
using System.IO;
using System.Collections;
using System.Runtime.Serialization.Formatters.Binary;

using JALBERIO.Common;
using JALBERIO.Common.Resources;
using JALBERIO.Common.Items;
using JALBERIO.Common.Types;
using JALBERIO.Common.Utilities;
namespace JALBERIO.UI.Editors.Items.Schedulers
{
	/// <summary>
	/// Scheduler error that carries only a message.
	/// </summary>
	internal class SchedulerException : Exception
	{
		public SchedulerException(string msg) : base(msg)
		{
		}
	}

    [Serializable]
    public class SchedEventCollection : CollectionBase,ICloneable
    {
        /// <summary>
        /// Largest gap between one event's end and the next event's begin that Pack still treats as
        /// continuous. It is zero by default, so only touching or overlapping events merge.
        /// </summary>
        private TimeSpan _distance;

        internal SchedEventCollection()
        {
            _distance = new TimeSpan(0,0,0,0);
        }
        internal SchedEventCollection(TimeSpan ts)
        {
            _distance = ts;
        }

        public int Add(SchedEvent se)
        {
            return List.Add(se);
        }
        public bool Contains(SchedEvent se)
        {
            return List.Contains(se);
        }
        public int IndexOf(SchedEvent se)
        {
            return List.IndexOf(se);
        }
        public void Insert(int index, SchedEvent se)
        {
            List.Insert(index,se);
        }
        public void Remove(SchedEvent se)
        {
            List.Remove(se);
        }
        // Use default properties.

        public SchedEvent this[int index]
        {
            get {return ((SchedEvent)List[index]);}
            set {List[index]=value;}
        }

        /// <summary>
        /// CollectionBase calls this before inserts and index sets, so anything that is not a
        /// SchedEvent, null included, is rejected with an ArgumentException.
        /// </summary>
        protected override void OnValidate(object value)
        {
            if (!(value is SchedEvent))
            {
                throw new ArgumentException("Incorrect type of data.");
            }
        }
        /// <summary>
        /// Sorts the inner list directly, without validation, using SchedEvent's own comparison.
        /// </summary>
        internal void SortList()
        {
            InnerList.Sort();
        }

        /// <summary>
        /// Optimizes list of events. 
        /// Working directly with class variable means that list will be changed.
        /// Changes in list are initiated count it. 
        /// </summary>
        /// <returns></returns>
        internal bool Pack()
        {
            bool nChanges = false;
            // Only neighbours i and i+1 are compared, and an overlap gives a negative gap that
            // also passes. Example with zero distance: 08:00–10:00 and 10:00–12:00 with equal
            // Value and ids give a gap of zero, so the first event becomes 08:00–12:00 and the
            // second is removed.
            for (int i=0;i<this.Count-1;i++)
            {
                SchedEvent events1 = (SchedEvent)this[i];
                SchedEvent events2 = (SchedEvent)this[i+1];
                TimeSpan ts = events2.dateBegin - events1.dateEnd;
                if (ts <= _distance)
                {
                    // Events must be goes in succession
                    if ((events2.Value == events1.Value) // if values are the same
                        &&  (_arrayEquals(events1.IdArray,events2.IdArray))) // and events id consists of the same id
                    {
                        nChanges = true;
                        if (events1.dateEnd < events2.dateEnd)
                            events1.dateEnd = events2.dateEnd;
                        // The recursive call rescans from the start. The outer loop then resumes
                        // against the shortened Count, and true is returned if any merge happened
                        // at this level.
                        Remove(events2);
                        Pack(); // recovery events[events-1] because of events[events] changed;
                    }
                }
            }
            return nChanges;
        }

        /// <summary>
        /// Deoptimizing list -distribute event into id 
        /// That expend every event to each event which id inclused
        /// in original event array id;
        /// </summary>
        internal SchedEventCollection DeOptimize()
        {
           
            // The result is a separate collection with zero distance, and this list is left
            // unchanged.
            SchedEventCollection newList =  new SchedEventCollection(new TimeSpan(0,0,0,0));
            for (int i=0;i<this.Count;i++)
            {
                SchedEvent events = (SchedEvent)this[i];
                foreach(int id in events.IdArray)
                {
                    // Each id gets its own single-element list, so the new events share no id list
                    // with the source.
                    ArrayList list = new ArrayList();
                    list.Add(id);

                    SchedEvent newEvent = new SchedEvent(events.dateBegin
                                        ,events.dateEnd,events.Value,list);
                    newList.Add(newEvent);
                }
            }
            return newList;
        }

        /// <summary>
        /// Returns true when any event whose ids include day ends at second 59. Only the Second
        /// part of dateEnd is tested.
        /// </summary>
        public bool IsDayEndingAtMidnigth(int day)
        {
            foreach(SchedEvent se in this)
            {
                if (se.IdArray.Contains(day))
                {
                    if (se.dateEnd.Second == 59)
                        return true;
                }
            }
            return false;
        }
        /// <summary>
        /// Optimizing list. Putting in one event all soch events with equable dateBegin,
        /// dateEnd and Value, but different Id
        /// </summary>
        internal bool Optimize()
        {
            bool nChanges = false;
            for (int i=0;i<this.Count-1;i++)
            {
                SchedEvent se_i = (SchedEvent)this[i];
               
                // Ids are not compared here, only times and Value. On a match, se_j's ids are
                // appended to se_i's list and sorted, which keeps the order _arrayEquals relies
                // on, and the recursive call restarts the scan.
                for (int j=i+1;j<this.Count;j++)
                {
                    SchedEvent se_j = (SchedEvent)this[j];
                    if(
                        (se_j.dateEnd == se_i.dateEnd )
                        &&(se_j.dateBegin == se_i.dateBegin)
                        &&(se_j.Value == se_i.Value) 
                        )
                    {
                        nChanges = true;
                        se_i.IdArray.AddRange(se_j.IdArray);
                        se_i.IdArray.Sort();
                        Remove(se_j);
                        Optimize();
                    }

                }
            }
            return nChanges;
        }
        internal void RemoveFakeEvents()
        {
            if (this.Count <= 1) return;
            for (int i = 0; i < this.Count - 1; i++)
            {
                SchedEvent se_i = (SchedEvent)this[i];
                for (int j = i + 1; j < this.Count; j++)
                {
                    SchedEvent se_j = (SchedEvent)this[j];
                    // Year and milliseconds are ignored, so events that differ only in those count
                    // as duplicates, and the earlier one is kept.
                    if (se_i.dateBegin.Day == se_j.dateBegin.Day
                        && se_i.dateBegin.Month == se_j.dateBegin.Month
                        && se_i.dateBegin.Hour == se_j.dateBegin.Hour
                        && se_i.dateBegin.Minute == se_j.dateBegin.Minute
                        && se_i.dateBegin.Second == se_j.dateBegin.Second
                        && se_i.dateEnd.Day == se_j.dateEnd.Day
                        && se_i.dateEnd.Month == se_j.dateEnd.Month
                        && se_i.dateEnd.Hour == se_j.dateEnd.Hour
                        && se_i.dateEnd.Minute == se_j.dateEnd.Minute
                        && se_i.dateEnd.Second == se_j.dateEnd.Second
                        && se_j.Value == se_i.Value
                        && _arrayEquals(se_i.IdArray, se_j.IdArray)
                        )
                    {
                        Remove(se_j);
                        // Stepping j back re-examines the item that shifted into the removed slot.
                        j--;
                    }
                }
            }
        }
        internal bool ContainsEventsInGroups(int gr)
        {
            foreach (SchedEvent se in this)
            {
                // gr is one less than the stored Group value, so gr 0 matches Group 1.
                if (se.Group == (gr + 1)) return true;
            }
            return false;
        }

        /// <summary>
        /// Compares position by position after casting each item to int, so the same ids in a
        /// different order count as unequal.
        /// </summary>
        private bool _arrayEquals(ArrayList a1,ArrayList a2)
        {
            int count = a1.Count;
            if (count != a2.Count) return false;
            for (int i=0;i<count;i++)
            {
                int val1 = (int)a1[i];
                int val2 = (int)a2[i];
                if (val1 != val2) return false;
            }
            return true;
        }

        #region ICloneable Members

        public object Clone()
        {
            // Serializing and reading back yields a deep copy of the events. Every stored object
            // must be serializable or Serialize throws, and 1000 is only the stream's starting
            // capacity.
            BinaryFormatter BF = new BinaryFormatter();
            MemoryStream MS = new MemoryStream(1000);
            BF.Serialize(MS, this);
            MS.Seek(0, System.IO.SeekOrigin.Begin);
            SchedEventCollection nList = (SchedEventCollection)BF.Deserialize(MS);
            return nList;
        }

        #endregion
    }
}
