/*
 * Serializes an XT/XP device object into a single raw byte buffer. The buffer holds a header with
 * the firmware ID and computed CDB and DDB lengths, then point counts, site and device text,
 * hex-encoded IO maps, flag bytes, per-point PIDB blocks and per-module configuration bytes.
 * Compile builds the layout in one pass: it calls CalculateCDBLength and CalculateDDBLength first,
 * then the Build_ helpers section by section, appending every result in order. The CDB formula
 * counts the same per-point and per-section sizes that Compile appends, so resizing a section
 * means updating that formula too. Compile also writes the variable part of both lengths back onto
 * the object. Which modules feed the DI and DO configuration bytes depends on module names and
 * their order in ExpModules.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using JALBERIO.Common.Objects;
using ByteArray = JALBERIO.FX.Common.Database.DBTable.ByteArray;
using JALBERIO.Utilities.Xml;
using JALBERIO.Common.Items;
using JALBERIO.Utilities.Converters;
using JALBERIO.Common.Types;
using JALBERIO.FX.Common;
using JALBERIO.Common.Devices;
using JALBERIO.Common.Objects.Items;

namespace JALBERIO.FX.Compilers.Objetcs
{
    /// <summary>
    /// XTXP Object Compiler
    /// </summary>
    public class XTXPObjectCompiler : NativeObjectCompiler
    {
        /// <summary>
        /// Fixed byte counts added to the computed variable parts. The DDB total adds both the DDB
        /// and SHDB fixed sizes, so a DDB length is always at least 32.
        /// </summary>
        private const short XTXP_CDB_FIXED_DIM = 25;
        private const short XTXP_DDB_FIXED_DIM =  6;
        private const short XTXP_SHDB_FIXED_DIM = 26;

        /// <summary>
        /// Constructor
        /// </summary>
        public XTXPObjectCompiler() : base() { }
        /// <summary>
        ///  Compiles the given XTXP object
        /// </summary>
        /// <param name="obj">Native Object to Compile</param>
        /// <returns>Raw data of the compiled XTXP Object</returns>
        public override ByteArray Compile(IAppObject obj)
        {
            // The cast throws InvalidCastException when the object does not implement IXtXpObject,
            // so only XT/XP objects may be routed here.
            IXtXpObject XTXP = (IXtXpObject)obj;
            IAttribute attribute;
            // value accumulates the whole result. mbrData holds only the header: a zero byte, the
            // byte-swapped FwID, then the two byte-swapped lengths.
            ByteArray value = new ByteArray(), mbrData = new ByteArray();
            byte[] temp;

            //FwID
            mbrData.Add(0);
            // The FwID bytes are swapped before being appended, as are the CDB and DDB lengths
            // below, so all header numbers share one byte order.
            mbrData.AddRange(BaseConverter.SwapBytes(BitConverter.GetBytes(XTXP.FwID)));

            
            //CDB FW Length
            byte CDB_FW_Length = CalculateCDBLength(XTXP);
            // Stores only the part of the CDB length above the object's FwDimension.CDB, cast to
            // byte. With a computed length of 67 and FwDimension.CDB of 25, the stored value is
            // 42. This mutates the object as a side effect of compiling.
            XTXP.VariableFwDimension.CDB = (byte)(CDB_FW_Length - XTXP.FwDimension.CDB);
            mbrData.AddRange(BaseConverter.SwapBytes(BitConverter.GetBytes((Int16)CDB_FW_Length)));
            //DDB FW Length
            short DDB_FW_Length = CalculateDDBLength(XTXP);
            // Same write-back for the DDB, kept as a short because DDB lengths can exceed one
            // byte.
            XTXP.VariableFwDimension.DDB = (short)(DDB_FW_Length - XTXP.FwDimension.DDB);
            mbrData.AddRange(BaseConverter.SwapBytes(BitConverter.GetBytes(DDB_FW_Length)));
            // The header goes first; everything appended after this follows it in the output.
            value.AddRange(mbrData);
            //Objects Quantity Information
            value.Add(XTXP.NumDIs);
            // Each count is appended as a single byte, in the fixed order DI, DO, AI, AO,
            // counters.
            value.Add(XTXP.NumDOs);
            value.Add(XTXP.NumAIs);
            value.Add(XTXP.NumAOs);
            value.Add(XTXP.NumberOfCounters);

            //Site Name
            attribute = XTXP.GetAttribute(eXtXpAttribute.SiteName);
            temp = Converter.ValueToRaw(attribute, true);
            value.AddRange(temp);

            //Device Description
            attribute = XTXP.GetAttribute(eXtXpAttribute.DeviceDescription);
            temp = Converter.ValueToRaw(attribute, true);
            value.AddRange(temp);

            //XT Number
            temp = BaseConverter.HexToByte(XTXP.XT_IO_Map);
            value.AddRange(temp);
            //XT Type
            temp = BaseConverter.HexToByte(XTXP.XT_IO_Typ);
            value.AddRange(temp);
            //XT Modules' IO map HO-BITS
            temp = BaseConverter.HexToByte(XTXP.XT_IO_Mod);
            value.AddRange(temp);

            //XT Config - AI Swap
            attribute = XTXP.GetAttribute(eXtXpAttribute.Analog_Input_Swap);
            temp = Converter.ValueToRaw(attribute, true);
            // Only the first raw byte of each flag is used. AI swap lands in bit 0 and the RTD
            // flag is shifted into bit 1. With swap 1 and RTD 1, XProperties is 0x03.
            byte XProperties = temp[0];

            //XT Config - PT-1000
            attribute = XTXP.GetAttribute(eXtXpAttribute.Analog_Input_RTD);
            temp = Converter.ValueToRaw(attribute, true);
            XProperties |= (byte)(temp[0] << 1);
            value.Add(XProperties);


           
            //System Auto Adjust
            attribute = XTXP.GetAttribute(eXtXpAttribute.System_Auto_Adjust);
            temp = Converter.ValueToRaw(attribute, true);
            value.AddRange(temp);

            //Value On Communication Failure
            attribute = XTXP.GetAttribute(eXtXpAttribute.Value_On_Communication_Failure);
            temp = Converter.ValueToRaw(attribute, true);
            value.AddRange(temp);
            
            // ddbData refers to the same buffer as value, so bytes appended through either name
            // end up in one stream.
            ByteArray ddbData = value;
            //AO & AI PIDB
            byte[] UnConfigurablePinPidb = new byte[4];
            // Four zero bytes are always appended here, regardless of the point counts.
            ddbData.AddRange(UnConfigurablePinPidb);

            //PIDB 
            //AO
            if (XTXP.NumAOs > 0)
            {
                // The 3-byte buffer is reused for every analog output. Each branch rewrites all
                // three bytes before appending, so nothing leaks from the previous point.
                byte[] AO_pidb = new byte[3];
                // Analog outputs are taken only from the first expansion module. Digital outputs,
                // by contrast, are gathered from every module.
                foreach (IXPOutputPoint p in XTXP.ExpModules[0].XPOutputPoints)
                    if (p.PointType == eChannelType.Analog)
                    {
                        if (p.Input.IsConnected)
                        {
                            // The connected input's raw firmware info fills the start of the
                            // buffer. Byte 2 is then set to the factor of the root source's type,
                            // found by following the connection back through Connector.
                            p.Input.FWInfo.Raw.CopyTo(AO_pidb, 0);
                            AO_pidb[2] = Connector.GetRootSource(p.Input).Type.TypeInfo.Factor;
                        }
                        else
                        {
                            AO_pidb[0] = 0;
                            AO_pidb[1] = 0;
                            AO_pidb[2] = 0;

                        }
                        value.AddRange(AO_pidb);
                    }
            }
            //DO
            if (XTXP.NumDOs > 0)
            {
                // Each digital output contributes 2 bytes. Unconnected points contribute two zero
                // bytes so the per-point stride stays fixed.
                byte[] DO_pidb = new byte[2];
                foreach (IXPModule module in XTXP.ExpModules)
                    foreach (IXPOutputPoint p in module.XPOutputPoints)
                        if (p.PointType == eChannelType.Digital)
                        {
                            if (p.Input.IsConnected)
                                p.Input.FWInfo.Raw.CopyTo(DO_pidb, 0);
                            else
                            {
                                DO_pidb[0] = 0;
                                DO_pidb[1] = 0;
                            }

                            value.AddRange(DO_pidb);
                        }
            }
            //AI
            if (XTXP.NumAIs > 0)
            {
                // The buffer is sized at 14 bytes per NumAIs and written at a 14-byte stride, one
                // block per analog point from Build_AIConfig.
                byte[] AI_pidb = new byte[14 * XTXP.NumAIs];
                int indx = 0;
                // Every analog input point of the first module is written here; more analog points
                // than NumAIs would overflow AI_pidb.
                foreach (IXPInputPoint p in XTXP.ExpModules[0].XPInputPoints)
                {
                    if (p.PointType != eChannelType.Analog)
                        continue;
                    byte[] aiconfig = Build_AIConfig(p).ToArray();
                    aiconfig.CopyTo(AI_pidb, indx);
                    indx += 14;
                }
                value.AddRange(AI_pidb);
            }

            // Configs is reused for both DI configuration bytes. Exactly two bytes are appended
            // whenever NumDIs is nonzero.
            byte Configs;
            //DI Configuration
            if (XTXP.NumDIs > 0)
            {
                // The list has four slots, so the name lookup supports at most four modules.
                // Unused slots stay empty strings, so comparisons against them simply fail.
                List<string> moduleType = new List<string> { "", "", "", "" };
                for (int i = 0; i < XTXP.ExpModules.Count; i++)
                {
                    moduleType[i] = XTXP.ExpModules[i].Name;
                }
                int fromWhichModule = 0;
                int numOfFoundDIs = XTXP.NumDIs;
                if (XTXP.NumDIs > 0)
                {
                    // An XP104C or XP105C first module supplies the first DI byte. Its DIs are
                    // subtracted from the remaining count, and the second byte will come from
                    // module 1.
                    if (moduleType[0].Equals("XP104C") || moduleType[0].Equals("XP105C"))
                    {
                        Configs = Build_DIConfig(XTXP.ExpModules[0]);
                        numOfFoundDIs -= XTXP.ExpModules[0].NumDIs;
                        fromWhichModule = 1;
                    }
                    else
                    {
                        Configs = 0;
                        // For any other first module the first byte is 0. If modules 0 and 1 are
                        // any pairing of XP106 and XP107, the second byte is taken from module 2
                        // instead of module 1.
                        if ((moduleType[0] == "XP106") && (moduleType[1] == "XP106") ||
                            (moduleType[0] == "XP107") && (moduleType[1] == "XP107") ||
                            (moduleType[0] == "XP106") && (moduleType[1] == "XP107") ||
                            (moduleType[0] == "XP107") && (moduleType[1] == "XP106"))
                        {
                            fromWhichModule = 2;
                        }
                    }
                    value.Add(Configs);

                    // The second DI byte is built only while DIs remain unaccounted for. For
                    // example, with XP104C then XP102 where XP104C holds every DI, the remaining
                    // count is 0 and the second byte is 0.
                    if (numOfFoundDIs > 0)
                    {
                        if (fromWhichModule == 2)
                        {
                            Configs = Build_DIConfig(XTXP.ExpModules[2]);
                        }
                        else
                        {
                            Configs = Build_DIConfig(XTXP.ExpModules[1]);
                        }
                    }
                    else
                    {
                        Configs = 0;
                    }
                    value.Add(Configs);
                }
            }

            //DI Prescaler
            if (XTXP.NumberOfCounters > 0)
                value.AddRange(Build_DIPrescaler(XTXP));

            //AO Configuration
            if (XTXP.NumAOs > 0)
            {
                // Build_AOConfig returns its own 2-byte array, which replaces the one allocated
                // here.
                byte[] temp1 = new byte[2];
                temp1 = Build_AOConfig(XTXP);
                value.AddRange(temp1);
            }

            //DO Configuration
            if (XTXP.NumDOs > 0)
            {
                byte Configs1;

                // DO selection uses the same four-slot name table as the DI section and always
                // appends exactly two bytes.
                List<string> moduleType = new List<string> { "", "", "", "" };
                for (int i = 0; i < XTXP.ExpModules.Count; i++)
                {
                    moduleType[i] = XTXP.ExpModules[i].Name;
                }
                int fromWhichModule = 0;
                int numOfFoundDOs = XTXP.NumDOs;
                if (XTXP.NumDOs > 0)
                {
                    // An XP102 or XP105C first module writes 0 for the first DO byte and leaves
                    // fromWhichModule at 0, so all DOs still count as remaining.
                    if (moduleType[0] == "XP102" | moduleType[0] == "XP105C")
                    {
                        Configs1 = 0;
                    }
                    else if ((moduleType[0] == "XP106") && (moduleType[1] == "XP106") ||
                            (moduleType[0] == "XP107") && (moduleType[1] == "XP107") ||
                            (moduleType[0] == "XP106") && (moduleType[1] == "XP107") ||
                            (moduleType[0] == "XP107") && (moduleType[1] == "XP106"))
                    {
                        // When modules 0 and 1 form an XP106/XP107 pair, their two configurations
                        // are merged into one byte and both modules' DOs are subtracted. For
                        // example, XP106, XP107, XP102 yields a combined first byte, and any
                        // remaining DOs come from module 2.
                        Configs1 = Build_DOConfig(XTXP.ExpModules[0], XTXP.ExpModules[1]);
                        fromWhichModule = 2;
                        numOfFoundDOs = numOfFoundDOs - XTXP.ExpModules[0].NumDOs - XTXP.ExpModules[1].NumDOs;
                    }
                    else
                    {
                        // Any other first module supplies the first byte alone, and the next
                        // candidate is module 1.
                        Configs1 = Build_DOConfig(XTXP.ExpModules[0]);
                        fromWhichModule = 1;
                        numOfFoundDOs -= XTXP.ExpModules[0].NumDOs;
                    }
                    value.Add(Configs1);

                    if (numOfFoundDOs > 0)
                    {
                        // The second byte repeats the pairing test one step further on: modules 1
                        // and 2 after a single or skipped first module, or modules 2 and 3 after a
                        // pair. Unpaired, the single next module is used.
                        if (fromWhichModule == 0 | fromWhichModule == 1)
                        {
                            if ((moduleType[1] == "XP106") && (moduleType[2] == "XP106") ||
                                (moduleType[1] == "XP107") && (moduleType[2] == "XP107") ||
                                (moduleType[1] == "XP106") && (moduleType[2] == "XP107") ||
                                (moduleType[1] == "XP107") && (moduleType[2] == "XP106"))
                            {
                                Configs1 = Build_DOConfig(XTXP.ExpModules[1], XTXP.ExpModules[2]);
                            }
                            else
                            {
                                Configs1 = Build_DOConfig(XTXP.ExpModules[1]);
                            }
                        }
                        else if (fromWhichModule == 2)
                        {
                            if ((moduleType[2] == "XP106") && (moduleType[3] == "XP106") ||
                                (moduleType[2] == "XP107") && (moduleType[3] == "XP107") ||
                                (moduleType[2] == "XP106") && (moduleType[3] == "XP107") ||
                                (moduleType[2] == "XP107") && (moduleType[3] == "XP106"))
                            {
                                Configs1 = Build_DOConfig(XTXP.ExpModules[2], XTXP.ExpModules[3]);
                            }
                            else
                            {
                                Configs1 = Build_DOConfig(XTXP.ExpModules[2]);
                            }
                        }
                    }
                    else
                    {
                        Configs1 = 0;
                    }
                    value.Add(Configs1);
                }
            }
            // The returned buffer is header, counts, text, maps, flags, PIDB blocks, then
            // configuration bytes, in that order.
            return value;
        }
        /// <summary>
        /// Calculates and returns the CDB length of the XtXp
        /// </summary>
        /// <param name="oXTXP">current Object</param>
        /// <returns>Length of the XTXP CDB</returns>
        private byte CalculateCDBLength(IXtXpObject oXTXP)
        {
            // Each flag below adds a fixed section size, but only when the matching point type
            // exists.
            short varLength,
                  dynamicTable = 0,
                  FrequencyConfig = 0,
                  dynamicTable1 = 0,
                  dynamicTable2 = 0,
                  dynamicTable3 = 0;

            if (oXTXP.NumAOs > 0)
                dynamicTable = 2;
            if (oXTXP.NumDIs > 0)
            {
                FrequencyConfig = 1;
                dynamicTable1 = 1;
            }
            if (oXTXP.NumDOs > 0)
            {
                dynamicTable2 = 1;
                dynamicTable3 = 1;
            }

            // Worked example with NumAOs 1, NumDOs 2, NumAIs 2, NumDIs 4 and one counter: 3 + 4 +
            // 28 + 1 + 1 + 1 + 2 + 1 + 1 = 42.
            varLength = (short)((3 * oXTXP.NumAOs) + (2 * oXTXP.NumDOs) + (14 * oXTXP.NumAIs) + FrequencyConfig + dynamicTable1 + oXTXP.NumberOfCounters + dynamicTable + dynamicTable2 + dynamicTable3);
            // Adding the fixed 25 gives 67 for that example. The byte cast wraps totals above 255.
            return (byte)(XTXP_CDB_FIXED_DIM + varLength);
        }
        /// <summary>
        /// Calculates and returns the DDB length of the XtXp
        /// </summary>
        /// <param name="oXTXP">current Object</param>
        /// <returns>Length of the XTXP DDB</returns>
        private short CalculateDDBLength(IXtXpObject oXTXP)
        {
            // The DDB length is the sum of four parts: the DDB fixed size, a PIDB-related part,
            // the SHDB fixed size, and a part for AO, AI and counter data.
            short varLength_aipidb = 0,
                    varLength_shdb;
            short varLength_aododiidb = 0;

            if (oXTXP.NumAIs != 0)
            {
                // With analog inputs, extra constant terms apply (the +1 inside the product and
                // the +2). For NumDIs 4, NumAIs 2 and one counter: 2 × 8 + 4 + 8 + 2 + 4 = 34.
                varLength_aipidb = (short)((2 * (oXTXP.NumDIs + oXTXP.NumAIs + 1 + oXTXP.NumberOfCounters)) + oXTXP.NumDIs + (4 * oXTXP.NumAIs) + 2 + (oXTXP.NumberOfCounters * 4));
            }
            else
            {
                // Without analog inputs those constants drop out. For NumDIs 4 and one counter: 2
                // × 5 + 4 + 4 = 18.
                varLength_aipidb = (short)((2 * (oXTXP.NumDIs + oXTXP.NumberOfCounters)) + oXTXP.NumDIs + (4 * oXTXP.NumberOfCounters));
            }
            
            // For NumAOs 1, NumAIs 2 and one counter this is 2 + 4 + 4 = 10.
            varLength_aododiidb = (short)((2 * oXTXP.NumAOs) + (2 * oXTXP.NumAIs) + (4 * oXTXP.NumberOfCounters));
            // Continuing the analog example: 6 + 34 + 26 + 10 = 76. The short cast wraps beyond
            // 32767.
            varLength_shdb = (short)(XTXP_DDB_FIXED_DIM + varLength_aipidb + XTXP_SHDB_FIXED_DIM + varLength_aododiidb);

            return varLength_shdb;
        }
        /// <summary>
        /// Creates and returns the relative AIPIDB
        /// </summary>
        /// <param name="AIpoint"> AI Point</param>
        /// <returns>AIPIDB Raw</returns>
        private ByteArray Build_AIConfig(IXPInputPoint AIpoint)
        {
            // Builds one analog input block: a scale factor byte, a flag byte, then six alarm and
            // threshold values.
            ByteArray temp = new ByteArray();
            IStandardAttribute attr;
            byte[] value = null;

            //Scale Factor
            attr = AIpoint.GetPointAttribute(eXPPointAttribute.ScaleFactor);
            temp.Add(attr.GetValue<byte>());
            //Inner Analog Bit | Report High Alarm | Report Low Alarm | Report Warning Alarm | Fault Enable
            byte ConfigByte = 0;
            //Inner Analog Bit
            attr = AIpoint.GetPointAttribute(eXPPointAttribute.InnerAnalog);
            // Flag layout: inner analog at bit 7, high alarm report at bit 6, low alarm report at
            // bit 5, warning report at bit 4.
            ConfigByte |= (byte)(attr.GetValue<byte>() << 7);
            //Report High Alarm
            attr = AIpoint.GetPointAttribute(eXPPointAttribute.ReportHighAlarm);
            ConfigByte |= (byte)(attr.GetValue<byte>() << 6);
            //Report Low Alarm
            attr = AIpoint.GetPointAttribute(eXPPointAttribute.ReportLowAlarm);
            ConfigByte |= (byte)(attr.GetValue<byte>() << 5);
            //Report Warning Alarm
            attr = AIpoint.GetPointAttribute(eXPPointAttribute.ReportWarningAlarm);
            ConfigByte |= (byte)(attr.GetValue<byte>() << 4);
            //Fault Enable
            attr = AIpoint.GetPointAttribute(eXPPointAttribute.FaultEnable);
            // Fault enable is ORed in unshifted, into the low bits. With inner analog, high alarm
            // and fault enable set to 1, the flag byte is 0xC1.
            ConfigByte |= attr.GetValue<byte>();

            temp.Add(ConfigByte);
            //Analog High Alarm
            attr = AIpoint.GetPointAttribute(eXPPointAttribute.AnalogHighAlarm);
            // Each threshold is read as a single, converted with ToShortFloat, then byte-swapped.
            // The values are written in the order high, low, warning high, warning low, fault
            // high, fault low.
            value = Converter.ToShortFloat(attr.Value.ToSingle());
            temp.AddRange(BaseConverter.SwapBytes(value));
            //Analog Low Alarm
            attr = AIpoint.GetPointAttribute(eXPPointAttribute.AnalogLowAlarm);
            value = Converter.ToShortFloat(attr.Value.ToSingle());
            temp.AddRange(BaseConverter.SwapBytes(value));
            //Warning High Alarm
            attr = AIpoint.GetPointAttribute(eXPPointAttribute.WarningHighValut);
            value = Converter.ToShortFloat(attr.Value.ToSingle());
            temp.AddRange(BaseConverter.SwapBytes(value));
            //Warning Low Alarm
            attr = AIpoint.GetPointAttribute(eXPPointAttribute.WarningLowValue);
            value = Converter.ToShortFloat(attr.Value.ToSingle());
            temp.AddRange(BaseConverter.SwapBytes(value));
            //Fault High Alarm
            attr = AIpoint.GetPointAttribute(eXPPointAttribute.FaultHighValue);
            value = Converter.ToShortFloat(attr.Value.ToSingle());
            temp.AddRange(BaseConverter.SwapBytes(value));
            //Fault Low Alarm
            attr = AIpoint.GetPointAttribute(eXPPointAttribute.FaultLowValue);
            value = Converter.ToShortFloat(attr.Value.ToSingle());
            temp.AddRange(BaseConverter.SwapBytes(value));

            return temp;
        }
        /// <summary>
        /// Creates and returns the relative DI configuration
        /// </summary>
        private byte Build_DIConfig(IXPModule oModule)
        {
            // Builds one bit mask from every input point of the module, whatever its point type,
            // taking the channel position from enumeration order.
            byte bfrConfig = 0;
            int bfrConfig1;
            int channelCounter = 0;
            double d1;
            int inputTypeValues;
            foreach (IXPInputPoint p in oModule.XPInputPoints)
            {
                // The weight is 2 raised to the channel index, so channel n maps to bit n.
                d1 = Math.Pow(2.0, channelCounter);
                inputTypeValues = p.GetPointAttribute(eXPPointAttribute.InputType).GetValue<int>();
                // Example: InputType 1 on channels 0 and 2 gives 1 + 4, so the mask is 0x05. The
                // byte cast keeps only the low eight bits, so channels beyond 7 drop out.
                bfrConfig1 = (int)(inputTypeValues * d1);
                bfrConfig |= ((byte)bfrConfig1);
                channelCounter++;
            }

            return bfrConfig;
        }
        /// <summary>
        /// Creates and returns the relative DI configuration
        /// </summary>
        private byte Build_DIConfig(IXPModule oModule1, IXPModule oModule2)
        {
            // Both modules are masked from channel 0, so the same channel on each module sets the
            // same bit.
            byte bfrConfig = Build_DIConfig(oModule1);
            bfrConfig |= Build_DIConfig(oModule2);

            return bfrConfig;
        }
        /// <summary>
        /// Creates and returns the DI Prescaler as raw data
        /// </summary>
        private ByteArray Build_DIPrescaler(IXtXpObject oXTXP)
        {
            IStandardAttribute attr;
            ByteArray DIprescalerAsByteArray = new ByteArray();
            // Prescalers are read only from the first module's digital inputs, at most one per
            // counter.
            foreach (IXPInputPoint p in oXTXP.ExpModules[0].XPInputPoints)
            {
                // Only digital points count, and the Count check stops once NumberOfCounters bytes
                // are collected, so the result is never longer than the counter count.
                if (p.PointType == eChannelType.Digital && DIprescalerAsByteArray.Count < oXTXP.NumberOfCounters)
                {
                    attr = p.GetPointAttribute(eXPPointAttribute.Prescaler);
                    DIprescalerAsByteArray.Add(attr.GetValue<byte>());
                }
            }
            return DIprescalerAsByteArray;
        }
        /// <summary>
        /// Creates and returns the AO configuration as raw data
        /// </summary>
        /// <param name="oXTXP">Current XTXP object</param>
        /// <returns>The configuration as raw data</returns>
        private byte[] Build_AOConfig(IXtXpObject oXTXP)
        {
            int bfrConfigByte;
            // Only byte 0 is ever set; byte 1 always stays zero.
            byte[] byteAOConfig = new byte[2];
            int channelCounter = 0;
            double d;
            int intTemp;

            foreach (IXPOutputPoint p in oXTXP.ExpModules[0].XPOutputPoints)
            {
                // Each output gets a 2-bit field: the type is multiplied by 4 raised to the
                // channel index, then shifted into the upper nibble. Channel 0 uses bits 4–5 and
                // channel 1 uses bits 6–7, and later channels shift out of the byte.
                d = Math.Pow(4.0, channelCounter);
                intTemp = p.GetPointAttribute(eXPPointAttribute.OutputType).GetValue<int>();
                bfrConfigByte = (int)(intTemp * d);			//selects filling up bits
                // Example: type 1 on channel 0 gives 0x10 and type 2 on channel 1 gives 0x80, so
                // byte 0 is 0x90.
                byteAOConfig[0] |= (byte)(bfrConfigByte << 4);
                channelCounter++;
            }

            return byteAOConfig;
        }
        /// <summary>
        /// Creates and returns the relative DO configuration
        /// </summary>
        private byte Build_DOConfig(IXPModule oModule)
        {
            // Every output point of the module, whatever its point type, contributes its InputType
            // attribute as one bit.
            byte bfrConfig = 0;
            int bfrConfig1;
            int channelCounter = 0;
            double d1;
            int inputTypeValues;
            foreach (IXPOutputPoint p in oModule.XPOutputPoints)
            {
                d1 = Math.Pow(2.0, channelCounter);
                inputTypeValues = p.GetPointAttribute(eXPPointAttribute.InputType).GetValue<int>();
                bfrConfig1 = (int)(inputTypeValues * d1);
                // The shift by 4 places channel n at bit n + 4, so channels 0–3 fill the upper
                // nibble and the lower nibble stays clear. InputType 1 on channels 0 and 1 gives
                // 0x30.
                bfrConfig |= ((byte)(bfrConfig1 << 4));
                channelCounter++;
            }

            return bfrConfig;
        }
        /// <summary>
        /// Creates and returns the relative DO configuration
        /// </summary>
        private byte Build_DOConfig(IXPModule oModule1, IXPModule oModule2)
        {
            // Both modules start at channel 0, so their masks overlap on the same upper-nibble
            // bits and are merged by OR into one byte.
            byte bfrConfig = Build_DOConfig(oModule1);
            bfrConfig |= Build_DOConfig(oModule2);

            return bfrConfig;
        }
    }
} 
