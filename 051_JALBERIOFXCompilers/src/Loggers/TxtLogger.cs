/*
 * Renders every area of the compiled database as indented plain text and returns it as an ASCII
 * MemoryStream. GetLoggingInfo walks m_Db.Areas, writes a dashed separator line before each
 * top-level area and hands the area to pLogTxtArea. That method prints the area, its tables and
 * their details, then recurses into the sub-areas of extended areas. Tables that are themselves
 * log sources supply their own text in place of their Details list.
 */
using System.Text;
using JALBERIO.Common.Application.Compiler;
using JALBERIO.FX.Common.Database;

namespace JALBERIO.FX.Compilers.Loggers
{
	/// <summary>
	/// Text file debugger for Fw compiler
	/// </summary>
	public class TxtLogger:Logger
	{
		public TxtLogger(FwDatabase db) : base(db) { }
		public override System.IO.Stream GetLoggingInfo( eLogFormat format )
		{
			StringBuilder sb = new StringBuilder();
			foreach (DBArea area in m_Db.Areas)
			{
				sb.Append("-------------------------------------------------------------\r\n");
				sb.Append(pLogTxtArea(area));
			}
			string sLogData = sb.ToString();
			// A MemoryStream built from a byte array starts at position 0, so callers can read it
			// straight away.
			return new System.IO.MemoryStream(Encoding.ASCII.GetBytes(sLogData));
		}

        /// <summary>
        /// Each call returns a new builder, so the text of a sub-area is appended after all of its
        /// parent's tables.
        /// </summary>
        private StringBuilder pLogTxtArea(DBArea area)
        {
            StringBuilder sb = new StringBuilder();
            sb.Append("Area: " + area.AreaType + " (" + area.GetSize() + "): " + area.GetHexValue() + "\r\n");
            foreach (DBTable tbl in area.Tables)
            {
                sb.Append("   - Table: " + tbl.TableType + " (" + tbl.Size + "): " + tbl.GetHexValue() + "\r\n");
                sb.Append("          - Details:\r\n ");

                // A table that implements ILogSource is asked for its own Txt log. That log is
                // read fully and wrapped in a DETAILS banner; a null stream adds nothing after the
                // Details heading.
                if (tbl is ILogSource)
                {
                    ILogSource ls = (ILogSource)tbl;
                    System.IO.Stream logStream = ls.GetLoggingInfo(eLogFormat.Txt);
                    if (logStream != null)
                    {
                        string logTxt = "";
                        // Disposing the reader also closes the stream the table returned.
                        using (System.IO.StreamReader sr = new System.IO.StreamReader(logStream))
                        {
                            logTxt = sr.ReadToEnd();
                        }
                        string strTxt = logTxt;
                        if (strTxt != null)
                        {
                            sb.Append("\r\n\r\n===================================================================");
                            sb.Append("\r\n         --  DETAILS --");
                            sb.Append("\r\n===================================================================\r\n");
                            sb.Append(strTxt);
                            sb.Append("\r\n===================================================================\r\n");
                        }
                    }
                }
                else
                {
                    foreach (string s in tbl.Details)
                    {
                        // Each detail entry is split on '|': the first piece is the name, and the
                        // second is the value, printed with its character count. For example,
                        // "Id|0A1B" becomes "Id (4): 0A1B".
                        string[] sArray = s.Split('|');
                        sb.Append("                  - " + sArray[0] + " (" + sArray[1].Length + "): " + sArray[1] + "\r\n ");
                    }
                }
            }
            // Sub-areas are printed after this area's tables, without a separator line of their
            // own and at the same indentation.
            if (area is DBExtendedArea)
                foreach (DBArea subArea in (area as DBExtendedArea).SubAreas)
                    sb.Append(this.pLogTxtArea(subArea));
            return sb;
        }
	}
}
