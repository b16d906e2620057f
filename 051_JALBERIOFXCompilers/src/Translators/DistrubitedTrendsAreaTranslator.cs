/*
 * Compiles an application's trends into an area for a distributed database, reusing the byte
 * encoders inherited from TrendsAreaTranslator but laying the tables out differently. Trend names
 * go into the database's shared strings table instead of a table of their own, and a header
 * records the counts and the variable-area offset. Translate builds a TrendsInfo from the first
 * device application, then adds the header, event notification, string offset, descriptor,
 * start/stop condition and variable tables to the area in that order. The string offset is read
 * before the names are appended, so the descriptors can point into the shared table.
 */
using System;
using System.Linq;


using JALBERIO.Common.Application;
using JALBERIO.Common.Application.Compiler;
using JALBERIO.Common.Events;
using JALBERIO.Common.Items;
using JALBERIO.Common.Trends;
using JALBERIO.Common.Types;

using JALBERIO.FX.Common.Database;

using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Utilities.Converters;
using JALBERIO.Utilities.DesignByContract;


namespace JALBERIO.FX.Compilers.Translators
{
    public class DistrubitedTrendsAreaTranslator : TrendsAreaTranslator
    {
        public DistrubitedTrendsAreaTranslator(FwDatabase db, ICompilingDictionary refereces, IKeyRetriever keyRetriever)
            : base(db, refereces, keyRetriever)
        {
            
        }

        /// <summary>
        /// Returns null when the first device application has no trends. DeviceApplications must
        /// hold at least one entry, because index 0 is read unconditionally.
        /// </summary>
        public override DBArea Translate(object source)
        {
            IApplication application = source as IApplication;
            Check.Assert(application != null, "The source must be an IApplication");
            TrendsInfo ti = new TrendsInfo(application,application.DeviceApplications[0]);
            DBArea result = null;

            if (ti.TrendContainer.Trends != null && ti.TrendContainer.Trends.Count > 0)
            {
                Byte countCondition = 0;

                result = new DBArea(eDBArea.DistributedTrendsArea);

                DBTable headerTable = (DBTable)DatabaseFactory.CreateTable(eDBTable.Defaulttable);
                pCompileHeader(headerTable,ti,ref countCondition);
                result.AddTable(headerTable);

                DBTable eventsTable = (DBTable)DatabaseFactory.CreateTable(eDBTable.Trends_EventNotification);
                CompileTrendEventNotification(eventsTable, ti);
                result.AddTable(eventsTable);

                // m_Database must be an FwDistributedDatabase: otherwise the as-cast yields null
                // and GetArea is called on a null reference.
                DBArea sharedArea = (DBArea)((FwDatabase)(m_Database as FwDistributedDatabase)).GetArea(eDBArea.SharedArea);
                DBTable oSharedStrings = (DBTable)sharedArea.GetTable(eDBTable.SharedStringsTable);
                DBStringTable backStrings = (DBStringTable)oSharedStrings;

                DBTable stringsOffsetTable = (DBTable)DatabaseFactory.CreateTable(eDBTable.Trends_Strings);
                stringsOffsetTable.AddBytes("Free", new Byte[] { 0x0, 0x0 });
                // Read before CompileTrendStrings appends the offload string and the trend names,
                // and used as the base from which descriptor name offsets are counted.
                Int16 strOffset = (Int16)backStrings.Offset;
                stringsOffsetTable.AddNumber("Offset", strOffset);
                result.AddTable(stringsOffsetTable);

                CompileTrendStrings(backStrings, ti);

                DBTable descriptorsOffset = (DBTable)DatabaseFactory.CreateTable(eDBTable.TrendsDescriptorsOffset);

                // The criteria to calculate the offset of the descriptors is
                // the sum of the size of each string in the strings table
                if (ti.PeriodicOffload != null)
                    strOffset += (Int16)(((IItem)ti.PeriodicOffload.EventParameters.GetItemByKey(PARAM_TREND_STRING)).Value.ToString().TrimEnd().Length + 1);

                // countCondition is recomputed here through the out parameter. The header and the
                // descriptors count the non-null start and stop conditions in the same way, so the
                // header count matches the number of indices given out.
                descriptorsOffset.AddBytes("Descriptors", CompileTrendsDescriptor(strOffset, ti.TrendContainer.Trends,out countCondition));
                result.AddTable(descriptorsOffset);

                DBTable conditionsTable = (DBTable)DatabaseFactory.CreateTable(eDBTable.TrendStartStopConditions);
                conditionsTable.AddBytes("StartStopConditions", CompileStartStopConditions(ti.TrendContainer));
                result.AddTable(conditionsTable);
                
                DBTable bufferFullAndSamplePeriod = (DBTable)DatabaseFactory.CreateTable(eDBTable.TrendVariableInfo);
                CompileVariableValues(bufferFullAndSamplePeriod, ti);
                result.AddTable(bufferFullAndSamplePeriod);



                
            }
            return result;
        }

        /// <summary>
        /// Writes the version, the option byte and the trend count. It then counts every non-null
        /// start and stop condition across all trends into the caller's countCondition before
        /// storing it.
        /// </summary>
        private void pCompileHeader(DBTable oHeaderTable, TrendsInfo trendsInfo, ref Byte countCondition)
        {
            oHeaderTable.Add("DBVersion", DB_VERSION);
            oHeaderTable.Add("Options", CalculateTrendOption(trendsInfo.PeriodicOffload, trendsInfo.BufferFull));
            oHeaderTable.Add("NumTrends", (Byte)trendsInfo.TrendContainer.Trends.Count);

            countCondition = 0;
            foreach (ITrend trend in trendsInfo.TrendContainer.Trends)
            {
                if (trend.StartCondition != null)
                    countCondition++;
                if (trend.StopCondition != null)
                    countCondition++;
            }

            oHeaderTable.Add("NumConditions", countCondition);
            // The offset is 20 plus 8 bytes for each trend and for each condition; for example, 3
            // trends and 2 conditions give 20 + 24 + 16 = 60.
            Int16 varAreaOffset = (Int16)(20
                                          + (trendsInfo.TrendContainer.Trends.Count * 8)
                                          + (countCondition * 8));
            oHeaderTable.AddNumber("VarAreaOffs", varAreaOffset);
        }
    }
}
