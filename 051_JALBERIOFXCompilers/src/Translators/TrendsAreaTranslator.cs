/*
 * Compiles a device application's trends into byte tables for the target database. TrendsInfo
 * gathers the trend container, the notification priorities, the services, and the buffer-full and
 * periodic-offload event states. Translate then builds a trends area with a fixed sub-area
 * (header, descriptors, variable info, strings and event notification tables) and a variable
 * sub-area holding the percentage, offload time and sample periods. The protected encoders are
 * shared with derived translators and follow one ordering rule: strings are laid out with the
 * offload string first and then the trend names, and condition indices follow the same
 * trend-by-trend, start-then-stop order in which conditions are emitted.
 */
using System;
using System.Collections;
using System.Collections.Generic;


using JALBERIO.Common.Application;
using JALBERIO.Common.Application.Compiler;
using JALBERIO.Common.Events;
using JALBERIO.Common.Items;
using JALBERIO.Common.Services;
using JALBERIO.Common.Trends;
using JALBERIO.Common.Types;

using JALBERIO.FX.Common.Database;



using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Utilities.Converters;
using JALBERIO.Utilities.DesignByContract;

namespace JALBERIO.FX.Compilers.Translators
{
	public class TrendsAreaTranslator : AreaTranslator
	{
		/// <summary>
		/// Byte sizes of fields in the compiled layout. DIM_TREND_HEADER and DIM_TREND_DESCRIPTOR
		/// set the fixed area's starting size. A trend descriptor or a condition built with a
		/// two-byte reference comes to the 8 bytes given by DIM_TRENDED_VARIABLES_DESCRIPTORS and
		/// DIM_TREND_CONDITION.
		/// </summary>
		protected const int DIM_OFFSET =2;
		protected const int DIM_FREE_BYTE =1;
		protected const int DIM_FREE_WORD =2;
		protected const int DIM_REFERENCE =2;
		protected const int DIM_BYTE_INDEX = 1;
		protected const int DIM_DB_VERSION = 1;
		protected const int DIM_TREND_OPTION = 1;
		protected const int DIM_OFFSET_BLOCK_DESC_STRING = 2;
		protected const int DIM_UNUSED_BYTE = 1;
        protected const int DIM_MASKS = 4;
		protected const int DIM_NUM_OF_TRENDED_VARS = 1;
		private  const int DIM_SAMPLE_MODE = 1;
		private  const int DIM_UNIT_OF_MEAUSURE_ID = 1;
        protected const int DIM_TRENDED_VARIABLES_DESCRIPTORS = 8;	//Compiled

        protected const int DIM_TREND_EVENT_NOTIFICATION = 10;

		protected const int DIM_TREATMENT_DESCRIPTORS = 6;
		protected const int DIM_NUM_OF_DEFINED_CONDS = 1;
		private  const int DIM_TRIGGER_TYPE = 1;
		private  const int DIM_VARIABLE_FACTOR =1;
		private  const int DIM_TRIGGER_VALUE =4;
        protected const int DIM_TREND_CONDITION = 8;			//Compiled
		
		//Variables area
		private  const int DIM_BUFFER_FULL_PERCENT = 1;
		private  const int DIM_PERIODIC_OFFLOAD_TIME = 2;
		private  const int DIM_ACQUISITON_PERIOD_TREND = 2;



		private  const int DIM_TREND_EVENT_PARAM_HEADER = 4;

        protected const byte DB_VERSION = 1;
		private  const int  BYTE_LENGTH  =8;

		/// <summary>
		/// Keys into EventParameters: the percentage and end mode are read from the buffer-full
		/// state, and the offload period and trend string from the periodic-offload state.
		/// </summary>
		private const String PARAM_PERCENTAGE = "10";
		private const String PARAM_END_MODE = "11";
		private const String PARAM_OFFLOAD_PERIOD = "20";
		protected const String PARAM_TREND_STRING = "21";

		private const String TREND_AREA_DESCRIPTION = "Trend Table";

		/// <summary>
		/// The first three are used as SpecialTableId values for the fixed area's variable info,
		/// strings and event notification tables.
		/// </summary>
		private const Byte TREND_VARIABLES_INFO = 0;
		private const Byte TREND_STRINGS = 1;
		private const Byte TREND_EVENT_NOTIFICATION = 2;
		private const Byte TREND_START_STOP_COND = 3;

		private const int DIM_NUMBER_OF_DESCRIPTORS = 1;
		private const int DIM_TREND_HEADER = 6;
		private const int DIM_TREND_AREA_ID = 1;
		private const int DIM_TREND_SECTION_OFFSET = 2;
		private const int DIM_TREND_DESCRIPTOR = 4;
		private const int DIM_TRENDED_VARS_HEADER = 2;
		private const int DIM_START_STOP_COND_HEADER = 2;

        /// <summary>
        /// Holds the inputs the encoders need. Priorities, BufferFull and PeriodicOffload stay null
        /// when the container has no trend event.
        /// </summary>
        public class TrendsInfo
        {
            public TrendsInfo(IApplication app, IDeviceApplication devApp)
            {
                m_Services = app.Services;
                m_TrendContainer = devApp.TrendContainer;
                ILogicEvent oEvent = m_TrendContainer.TrendEvent;
                if (oEvent != null)
                {
                    m_Priorities = oEvent.NotificationPriorities;
                    // Only the first two event states are used: index 0 is the buffer-full state
                    // and index 1 the periodic offload. Extra states are ignored, and a state that
                    // is not an ITrendEventState makes the cast throw InvalidCastException.
                    for (int i = 0, s = oEvent.States.Count; i < s; i++)
                    {
                        if (i == 0)
                            m_BufferFull = (ITrendEventState)oEvent.States[i];
                        else if (i == 1)
                            m_PeriodicOffLoad = (ITrendEventState)oEvent.States[i];
                    }
                }
            }

            private ITrendContainer m_TrendContainer = null;
            private INotificationPriority[] m_Priorities = null;
            private ITrendEventState m_BufferFull = null;
            private ITrendEventState m_PeriodicOffLoad = null;
            private IServices m_Services = null;

            public ITrendContainer TrendContainer { get { return m_TrendContainer; } }
            public INotificationPriority[] Priorities { get { return m_Priorities; } }
            public ITrendEventState BufferFull { get { return m_BufferFull; } }
            public ITrendEventState PeriodicOffload { get { return m_PeriodicOffLoad; } }
            public IServices Services { get { return m_Services; } }
        }

		private ICompilingDictionary m_References = null;
		private IKeyRetriever m_keyRetriever = null;

        /// <summary>
        /// The references resolve item keys to the hex references written into descriptors and
        /// conditions; keyRetriever supplies the item types that conditions need.
        /// </summary>
        public TrendsAreaTranslator(FwDatabase db, ICompilingDictionary refereces, IKeyRetriever keyRetriever)
            : base(db)
        {
            m_References = refereces;
            m_keyRetriever = keyRetriever;
        }

        /// <summary>
        /// Returns null when the container has no trends. Otherwise the area holds the fixed
        /// sub-area followed by the variable one.
        /// </summary>
        public override DBArea Translate(object source)
        {
            TrendsInfo trendsInfo = source as TrendsInfo;
            Check.Assert(trendsInfo != null, "The source must be an TrendsAreaTranslator.TrendsInfo");

            DBExtendedArea dbTrendsArea = null;

            if (trendsInfo.TrendContainer.Trends != null && trendsInfo.TrendContainer.Trends.Count > 0)
            {
                dbTrendsArea = new DBExtendedArea(EmbededFormatData.PLCcode, eDBArea.TrendsArea);
				
				//Create Areas
				DBExtendedArea dbTrendsFixedArea = new DBExtendedArea(EmbededFormatData.PLCcode, eDBArea.TrendsFixedArea);
                dbTrendsArea.AddArea(dbTrendsFixedArea);

                DBExtendedArea dbTrendsVariableArea = new DBExtendedArea(EmbededFormatData.PLCcode, eDBArea.TrendsVariableArea);
                dbTrendsArea.AddArea(dbTrendsVariableArea);
                //Compile Fixed
				pCompileTrendsFixedArea(dbTrendsFixedArea, trendsInfo);
				
				//Compile Variable
                pCompileTrendsVariableArea(dbTrendsVariableArea, trendsInfo);
            }

            return dbTrendsArea;
        }

        /// <summary>
        /// The variable sub-area holds only the variable values table, with special id 4.
        /// </summary>
        private void pCompileTrendsVariableArea(DBExtendedArea trendsVariableArea, TrendsInfo trendsInfo)
        {
            //compile data table
			DBTable variableValuesTable = (DBTable)DatabaseFactory.CreateTable(eDBTable.TrendsVariableValues);
            variableValuesTable.SpecialTableId = 4;
			
            CompileVariableValues(variableValuesTable, trendsInfo);
			trendsVariableArea.AddTable(variableValuesTable);
        }
		
		/// <summary>
		/// numOfTables counts the three content tables and is written into the header, so the
		/// header is compiled after those tables.
		/// </summary>
		private void pCompileTrendsFixedArea(DBExtendedArea trendsFixedArea, TrendsInfo trendsInfo)
		{
            Byte numOfCondition = 0;
			Byte numOfTables = 0;



            DBTable fixHeaderTable = (DBTable)DatabaseFactory.CreateTable(eDBTable.Defaulttable);
            DBTable descriptorsTable = (DBTable)DatabaseFactory.CreateTable(eDBTable.TrendsDescriptorTable);
			DBTable variableInfoTable  = (DBTable)DatabaseFactory.CreateTable(eDBTable.TrendVariableInfo);
			DBTable stringsTable = (DBTable)DatabaseFactory.CreateTable(eDBTable.Trends_Strings);
			DBTable eventNotificationTable = (DBTable)DatabaseFactory.CreateTable(eDBTable.Trends_EventNotification);


            variableInfoTable.SpecialTableId = TREND_VARIABLES_INFO;
			pCompileTrendedVarsInfo(variableInfoTable, trendsInfo, out numOfCondition);
            numOfTables++;
			
            stringsTable.SpecialTableId = TREND_STRINGS;
            CompileTrendStrings(stringsTable, trendsInfo);
			numOfTables++;
			
            eventNotificationTable.SpecialTableId = TREND_EVENT_NOTIFICATION;
			CompileTrendEventNotification(eventNotificationTable, trendsInfo);
			numOfTables++;

            fixHeaderTable.SpecialTableId = 0x0ff;
            pCompileHeader(fixHeaderTable, trendsInfo, numOfTables);

            trendsFixedArea.AddTable(fixHeaderTable);
            trendsFixedArea.AddTable(descriptorsTable);

            trendsFixedArea.AddTable(variableInfoTable);
			trendsFixedArea.AddTable(stringsTable);
			trendsFixedArea.AddTable(eventNotificationTable);

            descriptorsTable.SpecialTableId = 0x0ff;

            // The starting size is the 6-byte header plus 4 bytes per counted table: 6 + 4 × 3 =
            // 18. The descriptors table is filled last, after every table has been added to the
            // area.
            int currDimension = DIM_TREND_HEADER + (DIM_TREND_DESCRIPTOR * numOfTables);

            pCompileDescriptorsTable(descriptorsTable, trendsFixedArea, numOfTables, currDimension);
        }

        /// <summary>
        /// Writes 6 bytes, matching DIM_TREND_HEADER: the version, the option byte, a zero two-byte
        /// index with its bytes swapped, the area count and an unused byte.
        /// </summary>
        private void pCompileHeader(DBTable oHeaderTable, TrendsInfo trendsInfo, Byte NumberOfAreas)
        {
            oHeaderTable.AddBytes("Header",
                                  new Byte[]{
                                      DB_VERSION,
                                      CalculateTrendOption(trendsInfo.PeriodicOffload,trendsInfo.BufferFull)});

            UInt16 byte_index = 0x0;
            oHeaderTable.AddBytes("",BaseConverter.SwapBytes(BitConverter.GetBytes(Convert.ToUInt16(byte_index))));
            oHeaderTable.Add("Number Of Areas",NumberOfAreas);
            oHeaderTable.Add("Unused",(byte)0x0);
        }

        /// <summary>
        /// Returns 4 bytes (DIM_MASKS): one bit for each treatment service type of the buffer-full
        /// state, then the same for the periodic offload, then two zero bytes. A ServiceType of n
        /// sets bit n-1, so types 1 and 3 set bits 0 and 2. Type 0 or a type above 8 gives an index
        /// outside the BitArray, and the BitArray throws ArgumentOutOfRangeException.
        /// </summary>
        private DBTable.ByteArray CompileMasks(TrendsInfo trendsInfo)
        {
            BitArray currentBits = new BitArray(BYTE_LENGTH, false);
            DBTable.ByteArray maskBytes = new DBTable.ByteArray();

            if ((trendsInfo.BufferFull != null) && (trendsInfo.BufferFull.Treatments != null))
            {
                for (int i = 0; i < trendsInfo.BufferFull.Treatments.Count; i++)
                {
                    currentBits[(int)trendsInfo.BufferFull.Treatments[i].ServiceType - 1] = true;
                }
            }
            maskBytes.Add(currentBits.BitsToByte());
            // Cleared so the offload byte does not inherit the buffer-full bits.
            currentBits.SetAll(false);
            if ((trendsInfo.PeriodicOffload != null) && (trendsInfo.PeriodicOffload.Treatments != null))
            {
                for (int i = 0; i < trendsInfo.PeriodicOffload.Treatments.Count; i++)
                {
                    currentBits[(int)trendsInfo.PeriodicOffload.Treatments[i].ServiceType - 1] = true;
                }
            }
            maskBytes.Add(currentBits.BitsToByte());
            maskBytes.AddRange(new Byte[] { 0x0, 0x0 });
            return maskBytes;
        }

        /// <summary>
        /// Writes the trend count and an unused byte, then the descriptors. numberOfCondition
        /// returns the count of start and stop conditions.
        /// </summary>
        private void pCompileTrendedVarsInfo(DBTable oVariableInfoTable, TrendsInfo trendsInfo, out byte numberOfCondition)
        {
            int offset = 0;

            oVariableInfoTable.Add("Number OF Trends", (Byte)trendsInfo.TrendContainer.Trends.Count);
            oVariableInfoTable.Add("Unused", (Byte)0x0);

            // Trend names follow the offload string in the strings table, so the first name's
            // offset is the trimmed offload string's length plus one; for example, "Offload" gives
            // 8. Without an offload state the names start at 0.
            if (trendsInfo.PeriodicOffload != null)
                offset = trendsInfo.PeriodicOffload.EventParameters.GetItemByKey(PARAM_TREND_STRING).GetValue<String>().TrimEnd().Length + 1;

            DBTable.ByteArray descriptors = CompileTrendsDescriptor(offset, trendsInfo.TrendContainer.Trends, out numberOfCondition);
            oVariableInfoTable.AddBytes("Descriptors", descriptors);
        }

        /// <summary>
        /// Writes the condition count, then the compiled conditions, then each condition's
        /// linked-item reference bytes, all in the same trend-by-trend, start-then-stop order.
        /// </summary>
        private void pCompileTrendStartStopCond(DBTable oStartStopTable, TrendsInfo trendsInfo, int numberOfCondition)
        {
            //write number of condition

            oStartStopTable.Add("Number Of Condition", (Byte)numberOfCondition);

            DBTable.ByteArray startStopCond = CompileStartStopConditions(trendsInfo.TrendContainer);
            String ref_condition;

            foreach (ITrend trend in trendsInfo.TrendContainer.Trends)
            {
                if (trend.StartCondition != null)
                {
                    ref_condition = m_References.GetApplicationReference(trend.StartCondition.LinkedItemKey);
                    startStopCond.AddRange(ref_condition.HexToByte());
                }
                if (trend.StopCondition != null)
                {
                    ref_condition = m_References.GetApplicationReference(trend.StopCondition.LinkedItemKey);
                    startStopCond.AddRange(ref_condition.HexToByte());
                }
            }
            oStartStopTable.AddBytes("StartStop Conditions", startStopCond);
        }

        /// <summary>
        /// Writes the 4 mask bytes, then a 6-byte array with one slot per service type (type n goes
        /// in slot n-1, so types outside 1..6 throw IndexOutOfRangeException). Each slot holds the
        /// type in the low nibble and the priority shifted into the high nibble; type 2 with
        /// priority 3 becomes 0x32 in slot 1. Explicit priorities take precedence, and the
        /// services' default priorities are used only when Priorities is null.
        /// </summary>
        protected void CompileTrendEventNotification(DBTable oEventNotificationTable, TrendsAreaTranslator.TrendsInfo trendsInfo)
        {			
            Byte eventType; 
            Byte[] serviceNotify = new Byte[6] { 0x0, 0x0, 0x0, 0x0, 0x0, 0x0 };

            DBTable.ByteArray masks =  CompileMasks(trendsInfo);
            oEventNotificationTable.AddBytes("Masks",masks);


            if (trendsInfo.Priorities != null)
            {
                for (int i = 0; i < trendsInfo.Priorities.Length; i++)
                {
                    INotificationPriority priority = trendsInfo.Priorities[i];
                    int index = (int)priority.ServiceType - 1;
                    eventType = (Byte)((byte)priority.ServiceType | priority.Priority << 4);
                    //update to bacnet
                    serviceNotify[index] = eventType;
                }
            }
            else if (trendsInfo.Services != null)
            {
                for (int i = 0; i < trendsInfo.Services.Count; i++)
                {
                    // Unknown services are skipped, so their slot stays 0.
                    if (trendsInfo.Services[i].Type != eServiceType.Unknown) //GUIDS-31 - avoid noService!!!
                    {
                        int index = (int)trendsInfo.Services[i].Type - 1;
                        eventType = (Byte)((byte)trendsInfo.Services[i].Type | trendsInfo.Services[i].DefaultPriority << 4);
                        //update to bacnet
                        serviceNotify[index] = eventType;
                    }
                }
            }
            oEventNotificationTable.AddBytes("Services priority", serviceNotify);
        }
		
		#region Work with Trends
		/// <summary>
		/// This order defines the offsets the descriptors use: the periodic offload string first,
		/// when present, then each trend's DisplayName in list order. Each string is added under
		/// its own text as the field name.
		/// </summary>
		protected void CompileTrendStrings(DBTable oStringsTable, TrendsAreaTranslator.TrendsInfo trendsInfo)
		{
            Byte[] result;
            String name;

			if (trendsInfo.PeriodicOffload != null)
			{
                name = trendsInfo.PeriodicOffload.EventParameters.GetItemByKey(PARAM_TREND_STRING).GetValue<String>();
				result = name.StringToByte();
				oStringsTable.AddBytes(name,result);
			}

            foreach (ITrend trend in trendsInfo.TrendContainer.Trends)
			{
				name = trend.DisplayName;
                result = name.StringToByte();
				oStringsTable.AddBytes(name, result);
			}
		}

        /// <summary>
        /// Compile Api Trends to DBTable ByteArray
        /// </summary>
        /// <param name="startOffset">offset of the first trend string</param>
        /// <param name="trends">List<ITrend></param>
        /// <param name="numberOfCondition">number of compiled start and stop conditions</param>
        protected DBTable.ByteArray CompileTrendsDescriptor(int startOffset, IList<ITrend> trends, out byte numberOfCondition)
        {
            // Each trend gets a sample mode byte (1 for periodic sampling, 2 otherwise), the unit
            // conversion id, the trend's reference bytes, the start and stop condition indices,
            // and the byte-swapped two-byte offset of its name.
            DBTable.ByteArray descriptors = new DBTable.ByteArray();
            numberOfCondition = 0;
			
            foreach (ITrend trend in trends)
            {
                Byte st = trend.Mode == eTrendMode.Periodic_Sample ? (Byte)(0x1) : (Byte)(0x2);
				descriptors.Add(st);

                descriptors.Add(trend.UnitConversionID);

                String ref_id = m_References.GetApplicationReference(trend.Key);
                Byte[] key = ref_id.HexToByte();
				descriptors.AddRange(key);

                // Indices count up across all trends in start-then-stop order, matching the order
                // in which CompileStartStopConditions emits conditions. A trend with both a start
                // and a stop gets 0 and 1, and a following trend with only a stop gets 0xff and 2.
                if (trend.StartCondition != null)
                    descriptors.Add(numberOfCondition++);		//Number of conditions index
                else 
                    descriptors.Add((Byte)0xff);			//No conditin index => 0xff

                if (trend.StopCondition != null)
                    descriptors.Add(numberOfCondition++);
                else
                    descriptors.Add((Byte)0xff);

				// Convert.ToUInt16 throws OverflowException if the running offset falls outside
				// 0..65535.
				descriptors.AddRange( BaseConverter.SwapBytes(BitConverter.GetBytes(Convert.ToUInt16(startOffset))));
				
                // Each name takes its length plus one byte; starting from 8, the names "Temp" and
                // "Flow" get offsets 8 and 13.
                startOffset += trend.DisplayName.Length + 1;
            }
            return descriptors;
        }
		
		/// <summary>
		/// Concatenates the compiled conditions trend by trend, start before stop, and skips null
		/// conditions.
		/// </summary>
		protected DBTable.ByteArray CompileStartStopConditions(ITrendContainer trendContainer)
		{
			DBTable.ByteArray startStopBytes = new DBTable.ByteArray();

            foreach (ITrend trend in trendContainer.Trends)
			{
                if (trend.StartCondition != null)
                    startStopBytes.AddRange(pCompileCondition(trend.StartCondition));
                if (trend.StopCondition != null)
                    startStopBytes.AddRange(pCompileCondition(trend.StopCondition));
			}
			return startStopBytes;
		}
		
		
        /// <summary>
        /// BufferFull must be non-null. Writes the percentage byte, a free byte, the offload period
        /// (0 without an offload state) and one UInt16 sample period per trend, named AcqPerdiod 0,
        /// 1 and so on in list order.
        /// </summary>
        protected void CompileVariableValues(DBTable oBufferFullAndSamplePeriodTable, TrendsAreaTranslator.TrendsInfo trendsInfo)
        {
            Int16 offloadTime = 0;
            oBufferFullAndSamplePeriodTable.Add("BF Percentage", trendsInfo.BufferFull.EventParameters.GetItemByKey(PARAM_PERCENTAGE).GetValue<byte>());
            oBufferFullAndSamplePeriodTable.Add("Free", (Byte)0x0);

            if (trendsInfo.PeriodicOffload != null)
                offloadTime = trendsInfo.PeriodicOffload.EventParameters.GetItemByKey(PARAM_OFFLOAD_PERIOD).GetValue<Int16>();

            oBufferFullAndSamplePeriodTable.AddNumber("Offload Time", offloadTime);

            int i = 0;
            foreach (ITrend trend in trendsInfo.TrendContainer.Trends)
            {
                // Convert.ToUInt16 throws OverflowException for a SamplePeriod outside the UInt16
                // range.
                oBufferFullAndSamplePeriodTable.AddNumber("AcqPerdiod " + i++, Convert.ToUInt16(trend.SamplePeriod));
            }
        }		

        /// <summary>
        /// Bit 7 mirrors the offload's IsEnabled; bit 0 or 1 marks the offload as non-broadcast or
        /// broadcast; bit 4 or 5 marks the NotNATInt32Value or Full end mode, and other modes set
        /// neither; bit 2 or 3 marks buffer-full as non-broadcast or broadcast. oBufferFull must be
        /// non-null. An enabled, non-broadcast offload with a broadcast buffer-full in Full mode
        /// sets bits 0, 3, 5 and 7.
        /// </summary>
        protected Byte CalculateTrendOption(ITrendEventState oPeriodicOffload, ITrendEventState oBufferFull)
        {
            BitArray bits = new BitArray(BYTE_LENGTH, false);

            if (oPeriodicOffload != null)
            {
                bits[7] = oPeriodicOffload.IsEnabled;

                if (oPeriodicOffload.IsBroadcast == false)
                    bits[0] = true;
                else
                    bits[1] = true;
            }

            Int16 endMode = oBufferFull.EventParameters.GetItemByKey(PARAM_END_MODE).GetValue<Int16>();

            switch (endMode)
            {
                case (Int16)eTrendEndMode.NotNATInt32Value:
                    bits[4] = true;
                    break;
                case (Int16)eTrendEndMode.Full:
                    bits[5] = true;
                    break;
            }

            if (oBufferFull.IsBroadcast == false)
                bits[2] = true;
            else
                bits[3] = true;

            return bits.BitsToByte();

        }

        /// <summary>
        /// Builds one condition: a byte holding the item type's length shifted left by 5 and OR'd
        /// with the trigger type, then the type's factor, then the linked item's reference bytes,
        /// then a 4-byte value field. That field is the byte value plus three 0xff bytes for
        /// byte-length items, and four 0xff bytes otherwise. With a two-byte reference the
        /// condition is 8 bytes, as DIM_TREND_CONDITION gives.
        /// </summary>
        private DBTable.ByteArray pCompileCondition(ITriggerCondition condition)
        {
            DBTable.ByteArray retVal = new DBTable.ByteArray();
            // The linked item's type, looked up by key, decides both the length bits and whether a
            // value byte is written.
            IType conditionType = m_keyRetriever.GetItem(condition.LinkedItemKey).Type;

            Byte fieldOne = (Byte)(((Byte)conditionType.Length << 5) | (Byte)condition.TriggerConditionType);
            retVal.Add(fieldOne);

            retVal.Add(conditionType.TypeInfo.Factor);
            
            String condRef = m_References.GetApplicationReference(condition.LinkedItemKey);
            retVal.AddRange(condRef.HexToByte());

            if (conditionType.Length == DataLength.Byte)
            {
                retVal.Add(condition.ValueAsByte);
                retVal.AddRange(new Byte[] { 0xff, 0xff, 0xff });
            }
            else
            {
                retVal.AddRange(new Byte[] { 0xff, 0xff, 0xff, 0xff });
            }
            return retVal;
        }
		#endregion	
	}
}
