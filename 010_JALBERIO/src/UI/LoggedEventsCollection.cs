/*
 * Stores logged events in an ArrayList with a typed Add and indexer, and writes them to a text
 * file as one line per event. Each LoggedEvent holds a time stamp, a numeric level and a
 * description.
 */
using System;

namespace JALBERIO.UI
{
	/// <summary>
	/// Summary description for LoggedEventsCollection.
	/// </summary>
	/// 

	public class LoggedEventsCollection : System.Collections.ArrayList
	{

        public int	Add(LoggedEvent evnt) 
        {
            return base.Add(evnt);
        }
        
        /// <summary>
        /// Type-specific indexer.
        /// </summary>
        public new LoggedEvent this[int index]
        {
            get
            {
                // Throws InvalidCastException if something other than a LoggedEvent was put in
                // through the base ArrayList methods.
                return((LoggedEvent)base[index]);
            }
            set
            {
                base[index] = value;
            }
        }

        public  bool    saveTo(string textFilename)
        {
            // The file is overwritten rather than appended to, and ASCII encoding turns non-ASCII
            // characters into '?'.
            System.IO.StreamWriter  sw = new System.IO.StreamWriter(textFilename,false,System.Text.Encoding.ASCII);

            // save the collection as a list of readable text lines
            // date - event level - event message

            for (int l=0;l<base.Count;l++)
            {
                LoggedEvent     t = (LoggedEvent)base[l];
                // Only the date is written, with no time of day, so events from the same day share
                // the same prefix.
                string          s = String.Format("{0}-{1}: {2}",t.timeStamp.ToLongDateString(),t.level,t.description);

                sw.WriteLine(s);
            }

            sw.Flush();
            sw.Close();

            // Returns true once the file is written; errors while opening or writing are thrown
            // rather than returned as false.
            return true;
        }
	}

    public class LoggedEvent
	{
        public DateTime timeStamp;
        public int      level;
        public string   description;

        public LoggedEvent(DateTime timestamp, int level, string infos)
        {
            timeStamp=timestamp;
            this.level=level;
            description=infos;
        }
    }
}
