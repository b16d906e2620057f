/*
 * Turns the display application's data points into hex-text records and files them into per-type
 * areas of the ApplicationTable. Compile walks every point on every page of every folder, sends
 * each point to a record builder chosen by its point type and gives it a zero-based Index within
 * its area. LED conditions and button tasks whose source or target is not a page are then appended
 * to the logic area, continuing its numbering. Each non-empty area gets a type-code and count
 * header before it is handed to the container, and GetLog later reads the areas back from that
 * container. The record builders copy offsets that are already stored on the items, through
 * ICompile.GetOffset, and address book references from the compiling dictionary.
 */
using System;
using System.Collections.ObjectModel;
using System.Text;

using JALBERIO.Common.AddressBook;
using JALBERIO.Common.Application.Compiler;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Buttons;
using JALBERIO.Common.Displays.Compilers;
using JALBERIO.Common.Displays.Folders;
using JALBERIO.Common.Displays.Leds;
using JALBERIO.Common.Displays.Pages;
using JALBERIO.Common.Displays.Points;
using JALBERIO.Common.Types;
using JALBERIO.Utilities.Converters;

namespace JALBERIO.FX.Compilers.Displays.FixedAreas.ApplicationTable
{
    internal class DataPointCompiler : IAreaCompiler
    {
        #region Member Variables

        /// <summary>
        /// Application whose folders, LEDs, buttons and character tool are read by Compile and by
        /// every record builder; SetApplication replaces it between compilations.
        /// </summary>
        private IDisplayApplication _application;

        /// <summary>
        /// Maps item keys and source or target IDs to address book references; an empty answer is
        /// written as the "FFFF" null reference.
        /// </summary>
        private ICompilingDictionary _ctrlAppDictionary;

        /// <summary>
        /// Receives each finished area through SetArea, and the loggers read the areas back from it
        /// with GetArea.
        /// </summary>
        private ApplicationTable _container;

        /// <summary>
        /// Set by each Compile call; until Compile has run, both logs return only their "not
        /// enabled" text.
        /// </summary>
        private bool _logEnabled = false;

        #endregion
        #region Constructor and Destructor
        internal DataPointCompiler(IDisplayApplication application, ICompilingDictionary ctrlAppDisctionary, ApplicationTable table)
        {
            _application = application;
            _ctrlAppDictionary = ctrlAppDisctionary;
            _container = table;
        }

        #endregion

        #region IAreaCompiler Members

        /// <summary>
        /// Only swaps the application reference; it does not touch _container or any Index values
        /// already assigned.
        /// </summary>
        public void SetApplication(IDisplayApplication app)
        {
            _application = app;
        }

        /// <summary>
        /// Compiles the memory stream for the DataPoint Area
        /// </summary>
        /// <returns></returns>
        public StringBuilder Compile(bool logEnabled)
        {
            _logEnabled = logEnabled;
            // Each counter is both the next Index handed out in its area and, after the walk, the
            // record count written into that area's header.
            int numericCount1 = 0; //N1Area
            int numericCount2 = 0; //N2Area
            int numericCount4 = 0; //N4Area
            int fpCount = 0; //FPArea
            int logicCount = 0; //LogicArea
            int prefCount = 0; //PreferenceArea
            int systemCount = 0; //SystemArea
            int ipDataCount = 0; //IPString Area
            StringBuilder numericWritableArea1 = new StringBuilder(); //N1Area
            StringBuilder numericWritableArea2 = new StringBuilder(); //N2Area
            StringBuilder numericWritableArea4 = new StringBuilder(); //N4Area
            StringBuilder fpWritableArea = new StringBuilder();       //FPArea
            StringBuilder logicWritableArea = new StringBuilder();    //LogicArea
            StringBuilder prefWritableArea = new StringBuilder();     //PreferenceArea
            StringBuilder systemWritableArea = new StringBuilder();   //SystemArea
            StringBuilder ipDataWritableArea = new StringBuilder();   //IPString Area
            StringBuilder consolidatedWritableArea = new StringBuilder();        //All areas combined

            //Iterate through all DataPoints and write their streams to their respective holding places
            foreach (IFolder folder in _application.Folders)
            {
                foreach (IPage page in folder.Pages)
                {
                    foreach (IPoint point in page.Points)
                    {
                        IDisplayCompilableItem compPoint = point as IDisplayCompilableItem;
                        // Point types without a case here get no record and keep whatever Index
                        // they had.
                        switch (point.Type.Id)
                        {
                            case PointTypeEnum.N1 :
                                {
                                    numericWritableArea1.Append(CompileNumericPoint(point));
                                    // The Index is the point's position in its area in walk order,
                                    // folder by folder and then page by page, so the third N1
                                    // point found gets Index 2.
                                    compPoint.Index = numericCount1;
                                    numericCount1++;
                                }
                                break;

                            case PointTypeEnum.N2 :
                                {
                                    numericWritableArea2.Append(CompileNumericPoint(point));
                                    compPoint.Index = numericCount2;
                                    numericCount2++;
                                }
                                break;

                            case PointTypeEnum.N4 :
                                {
                                    numericWritableArea4.Append(CompileNumericPoint(point));
                                    compPoint.Index = numericCount4;
                                    numericCount4++;
                                }
                                break;

                            case PointTypeEnum.Float :
                                {

                                    // Float points share the numeric record layout with N1, N2 and
                                    // N4; only their value width and store area differ inside
                                    // CompileNumericPoint.
                                    fpWritableArea.Append(CompileNumericPoint(point));
                                    compPoint.Index = fpCount;
                                    fpCount++;
                                }
                                break;

                            case PointTypeEnum.Enum :
                                {
                                    // Enumeration points take the first logic indices, so the LED
                                    // conditions and tasks appended below are numbered after all
                                    // of them.
                                    logicWritableArea.Append(CompileLogicPoint(point));
                                    compPoint.Index = logicCount;
                                    logicCount++;
                                }
                                break;

                            case PointTypeEnum.Preference :
                                {
                                    prefWritableArea.Append(CompilePreferencePoint(point));
                                    compPoint.Index = prefCount;
                                    prefCount++;
                                }
                                break;

                            case PointTypeEnum.System :
                                {
                                    systemWritableArea.Append(CompileSystemPoint(point));
                                    compPoint.Index = systemCount;
                                    systemCount++;
                                }
                                break;

                            case PointTypeEnum.String :
                                {
                                    ipDataWritableArea.Append(CompileStringPoint(point));
                                    compPoint.Index = ipDataCount;
                                    ipDataCount++;
                                }
                                break;
                        }
                    }
                }
            }

            //And now the Leds
            foreach (IApplicationLed led in _application.ApplicationLeds)
            {
                foreach (ILedCondition condition in led.LedConditions)
                {
                    // A condition that has no source, or whose source is a page, gets no logic
                    // record.
                    if ((condition.Source != null) && !(condition.Source is IPage))
                    {
                        logicWritableArea.Append(CompileLedConditionDataPoint(condition));
                        (led as IDisplayCompilableItem).Index = logicCount;
                        logicCount++;
                    }
                }
            }

            //And now the buttons
            ICompilableCharactersInfo compChar = _application.Display.CharactersInfo as ICompilableCharactersInfo;
            System.Collections.Generic.IEnumerable<IApplicationTask> tasks;
            foreach (IApplicationButton button in _application.ApplicationButtons)
            {
                // Press tasks are numbered before the release tasks of the same button, and
                // buttons follow one another in collection order: a button with two qualifying
                // press tasks and one release task, reached with logicCount 6, assigns 6 and 7 to
                // the press tasks and 8 to the release task.
                tasks = button.TaskOnPress;
                foreach (IApplicationTask task in tasks)
                {
                    // Tasks with no target, or with a page target, get no logic record and no
                    // Index.
                    if ((task.Target != null)  && !(task.Target is IPage))
                    {
                        logicWritableArea.Append(CompileTaskDataPoint(task));
                        (task as IDisplayCompilableItem).Index = logicCount;
                        logicCount++;
                    }
                }

                tasks = button.TaskOnRelease;
                foreach (IApplicationTask task in tasks)
                {
                    if ((task.Target != null) && !(task.Target is IPage))
                    {
                        logicWritableArea.Append(CompileTaskDataPoint(task));
                        (task as IDisplayCompilableItem).Index = logicCount;
                        logicCount++;
                    }
                }
            }


            // Consolidate the streams into a single byte array
            if (numericWritableArea1.Length > 0)
            {
                //Area Type 7
                numericWritableArea1.Insert(0, compChar.ToHex(7, 2) + compChar.ToHex(numericCount1, 2));
                // Before this call the N1 area had its header inserted at position 0: area type
                // code 7 followed by the record count, each as a two-character hex field. The
                // other areas repeat this with their own codes, and an area with no records is
                // never passed to SetArea.
                _container.SetArea(eDBTableType.N1Area, numericWritableArea1);
            }

            if (numericWritableArea2.Length > 0)
            {
                numericWritableArea2.Insert(0, compChar.ToHex(8, 2) + compChar.ToHex(numericCount2, 2));
                _container.SetArea(eDBTableType.N2Area, numericWritableArea2);
            }

            if (numericWritableArea4.Length > 0)
            {
                numericWritableArea4.Insert(0, compChar.ToHex(9, 2) + compChar.ToHex(numericCount4, 2));
                _container.SetArea(eDBTableType.N4Area, numericWritableArea4);
            }

            if (fpWritableArea.Length > 0)
            {
                fpWritableArea.Insert(0, compChar.ToHex(10, 2) + compChar.ToHex(fpCount, 2));
                _container.SetArea(eDBTableType.FPArea, fpWritableArea);
            }

            //Area Type 12
            if (logicWritableArea.Length > 0)
            {
                // The logic count covers enumeration points, LED conditions and tasks together: 3
                // enum points, 2 qualifying conditions and 1 task give a header count of 6.
                logicWritableArea.Insert(0, compChar.ToHex(12, 2) + compChar.ToHex(logicCount, 2));
                _container.SetArea(eDBTableType.LogicArea, logicWritableArea);
            }

            if (prefWritableArea.Length > 0)
            {
                prefWritableArea.Insert(0, compChar.ToHex(28, 2) + compChar.ToHex(prefCount, 2));
                _container.SetArea(eDBTableType.PreferenceArea, prefWritableArea);
            }

            if (systemWritableArea.Length > 0)
            {
                systemWritableArea.Insert(0, compChar.ToHex(29, 2) + compChar.ToHex(systemCount, 2));
                _container.SetArea(eDBTableType.SystemArea, systemWritableArea);
            }

            if (ipDataWritableArea.Length > 0)
            {
                ipDataWritableArea.Insert(0, compChar.ToHex(45, 2) + compChar.ToHex(ipDataCount, 2));
                _container.SetArea(eDBTableType.IPStringArea, ipDataWritableArea);
            }

            return consolidatedWritableArea;
        }

        #endregion

        #region IAreaCompiler Members
        /// <summary>
        /// Gets the log in the specified format
        /// </summary>
        /// <param name="type">format type</param>
        /// <returns>string builder containing the log</returns>
        public StringBuilder GetLog(eLogFormat type)
        {
            // Any format other than Txt produces the XML log.
            if (type == eLogFormat.Txt)
            {
                return _getTextualLog();
            }
            else
            {
                return _getXMLLog();
            }
        }

        #endregion

        #region DataPoint Compilation Stream Methods
        /// <summary>
        /// Builds one numeric record in this order: a type byte, the APP_DataPoints offset, the
        /// address book reference, two representation blocks, the invalid-send offset, the
        /// DisplayAreas offset, then the minimum and maximum values. Compile uses it for N1, N2, N4
        /// and Float points, and the point's DataPoint must be an INumericDataPoint that also
        /// implements ICompile and ICompilableNumericDataPoint. The APP_DataPoints offset it copies
        /// is the one DeviceCompiler.Compile sets to "00" on every point's data point.
        /// </summary>
        public string CompileNumericPoint(IPoint point)
        {
            StringBuilder stream = new StringBuilder();
            ICompilableCharactersInfo chrTool = (_application.Display.CharactersInfo as ICompilableCharactersInfo);
            INumericDataPoint numDp = point.DataPoint as INumericDataPoint;
            ICompile tempNum = numDp as ICompile;

            //Write DataType and Data Size
            int dataType = (numDp.ReadOnly ? 0x00 : 0x80);
            // Type byte: bit 7 is set when the point is writable, the password level starts at bit
            // 5 and the data size at bit 2; a writable point with password level 1 and DataSize 2
            // gives 0x80 | 0x20 | 0x08 = 0xA8.
            dataType |= ((numDp.PasswordLevel.Id) << 5);
            dataType |= (numDp.DataSize << 2);
            stream.Append(chrTool.ToHex(dataType, 2));

            //Write the Display Reference offset
            stream.Append(tempNum.GetOffset(eDBTableType.APP_DataPoints));

            //Write the Reference Item in the Address book
            string appRef = _ctrlAppDictionary.GetApplicationReference(numDp.ItemKey);
            // An item key with no address book entry is written as "FFFF"; unlike in
            // CompileStringPoint, a shorter reference is not padded here.
            if (appRef.Equals(""))
            {
                appRef = "FFFF"; //NULL value
            }

            stream.Append(appRef);

            // Needs at least one representation; a data point with an empty Representations list
            // fails here.
            INumericRepresentation representation1 = numDp.Representations[0];
            int representation1TypeId = -1;
            // A representation counts as supported only when its conversion unit ID is a key of
            // the point type's SupportedConversionFunctions; the mapped value is the type id
            // written to the stream, and -1 marks an unsupported one.
            if ((point.Type as INumericPointType).SupportedConversionFunctions.ContainsKey(representation1.ConversionFunction.UnitID))
            {
                representation1TypeId = (point.Type as INumericPointType).SupportedConversionFunctions[representation1.ConversionFunction.UnitID];
            }

            // With a single representation, both slots start from the same object.
            INumericRepresentation representation2 = representation1;
            if (numDp.Representations.Count > 1)
            {
                representation2 = numDp.Representations[1];
            }

            int representation2TypeId = -1;
            if ((point.Type as INumericPointType).SupportedConversionFunctions.ContainsKey(representation2.ConversionFunction.UnitID))
            {
                representation2TypeId = (point.Type as INumericPointType).SupportedConversionFunctions[representation2.ConversionFunction.UnitID];
            }

            //Default - If Representation2TypeId is -1, use the Representation (Representation1)
            if (representation2TypeId < 0)
            {
                // Slot 2 is repaired first, so when only one slot is supported both slots end up
                // describing it: rep1 supported with id 3 and rep2 unsupported copies 3 and rep1
                // into slot 2.
                representation2TypeId = representation1TypeId;
                representation2 = representation1;
            }
            //Default - If Representation1TypeId is -1, use the Representation (Representation2)
            if (representation1TypeId < 0)
            {
                // Reached when slot 1 was unsupported; by now slot 2 holds either its own
                // supported representation or, if neither was supported, the copied -1, in which
                // case both slots keep -1.
                representation1TypeId = representation2TypeId;
                representation1 = representation2;
            }

            // Each slot is written as type id, decimal digits and the representation's own
            // DisplayAreas offset, so Representation objects must implement ICompile.
            stream.Append(chrTool.ToHex(representation1TypeId, 2));
            stream.Append(chrTool.ToHex(representation1.DecimalDigits, 2));
            stream.Append((representation1 as ICompile).GetOffset(eDBTableType.DisplayAreas));

            stream.Append(chrTool.ToHex(representation2TypeId, 2));
            stream.Append(chrTool.ToHex(representation2.DecimalDigits, 2));
            stream.Append((representation2 as ICompile).GetOffset(eDBTableType.DisplayAreas));

            // Width in hex characters of the min and max fields: 2 for N1, 4 for N2 and 8 for N4
            // and Float; the default of 2 applies to any other type.
            int valueSize = 2;
            switch (point.Type.Id)
            {
                case PointTypeEnum.Float :
                case PointTypeEnum.N4 :
                    valueSize = 8;
                    break;

                case PointTypeEnum.N1 :
                    valueSize = 2;
                    break;

                case PointTypeEnum.N2 :
                    valueSize = 4;
                    break;
            }

            // "FFFF" is written when the point does not send invalid values, otherwise the offset
            // in the store area for its point type; "0000" stays only for a type outside the
            // switch.
            string sendInvOffset = "0000"; //NULL
            if (!numDp.SendInvalid)
            {
                sendInvOffset = "FFFF"; //Already Invalid
            }
            else
            {
                //Write the negative of the memory location
	            //where the value is to be stored on the device side.
                switch (point.Type.Id)
                {
                    case PointTypeEnum.Float :
                    case PointTypeEnum.N4 :
                        // The store area depends on the type: Float and N4 use
                        // CtrlStorePointsArea, N1 uses CtrlStorePointsArea2 and N2 uses
                        // CtrlStorePointsArea4. The widths set here repeat the ones chosen above.
                        sendInvOffset = tempNum.GetOffset(eDBTableType.CtrlStorePointsArea);
                        valueSize = 8;
                        break;

                    case PointTypeEnum.N1 :
                        sendInvOffset = tempNum.GetOffset(eDBTableType.CtrlStorePointsArea2);
                        valueSize = 2;
                        break;

                    case PointTypeEnum.N2 :
                        sendInvOffset = tempNum.GetOffset(eDBTableType.CtrlStorePointsArea4);
                        valueSize = 4;
                        break;
                }
                
            }

            stream.Append(sendInvOffset);
            // The point's own DisplayAreas offset, separate from the per-representation offsets
            // written earlier.
            stream.Append(tempNum.GetOffset(eDBTableType.DisplayAreas));

            //From this part of the stream onwards - it can be compiled only after
            //the Bindings are resolved in the compilation phase.
            INumericType numType = (tempNum as INumericDataPoint).ReferencedItem.Type as INumericType;          
            // The bounds come from GetMin and GetMax and are converted with the referenced item's
            // INumericType, which must be set on the data point.
            double maxDiff = (tempNum as ICompilableNumericDataPoint).GetMax();
            double minDiff = (tempNum as ICompilableNumericDataPoint).GetMin();

            // Each bound becomes a typed value, then its raw bytes, then a 64-bit integer, and is
            // written with valueSize hex characters, so each bound of an N2 point takes 4
            // characters.
            IValue minVal = numType.CreateValue(minDiff);
            IValue maxVal = numType.CreateValue(maxDiff);
            byte[] minData = Common.Items.Converter.ValueToRaw(numType, minVal, true);
            byte[] maxData = Common.Items.Converter.ValueToRaw(numType, maxVal, true);

            //Min Difference and Max Difference
            stream.Append(chrTool.ToHex(BaseConverter.BytesToInt64(minData), valueSize));
            stream.Append(chrTool.ToHex(BaseConverter.BytesToInt64(maxData), valueSize));

            return stream.ToString();
        }

        /// <summary>
        /// Compiles a logic point - written to the LogicArea
        /// </summary>
        /// <param name="point">the logic point to be compiled</param>
        /// <returns>the stream representing a logic point</returns>
        private string CompileLogicPoint(IPoint point)
        {
            // Builds one logic record: a type byte without a size field, the APP_DataPoints
            // offset, the address book reference, the count of selected states, a zero byte, then
            // the DisplayAreas and EnumerationArea offsets.
            StringBuilder stream = new StringBuilder();
            IEnumDataPoint enumDp = point.DataPoint as IEnumDataPoint;
            ICompile tempEnum = enumDp as ICompile;
            ICompilableCharactersInfo chrTool = (_application.Display.CharactersInfo as ICompilableCharactersInfo);

            //Write DataType and Data Size
            int dataType = (enumDp.ReadOnly ? 0x00 : 0x80);
            // Only the writable bit and the password level are packed; a read-only point with
            // password level 2 gives 0x40.
            dataType |= ((enumDp.PasswordLevel.Id) << 5);
            stream.Append(chrTool.ToHex(dataType, 2));

            //Write the Display Reference offset
            stream.Append(tempEnum.GetOffset(eDBTableType.APP_DataPoints));

            //Write the Reference Item in the Address book
            string appRef = _ctrlAppDictionary.GetApplicationReference(enumDp.ItemKey);
            if (appRef.Equals(""))
            {
                appRef = "FFFF";
            }

            stream.Append(appRef);

            // Only statuses marked IsSelected are counted.
            int numStates = 0;
            foreach (IEnumStatus state in enumDp.EnumStatuses)
            {
                if (state.IsSelected)
                {
                    numStates++;
                }
            }

            // Number of Logical States can not be greater then the documented amount 
            if (numStates > 255)
            {
                // The count must fit one byte, so 300 selected states are written as 255.
                numStates = 255;
            }

            stream.Append(chrTool.ToHex(numStates, 2));

            // Fixed zero byte between the state count and the offsets.
            stream.Append("00");
            stream.Append(tempEnum.GetOffset(eDBTableType.DisplayAreas));
            stream.Append(tempEnum.GetOffset(eDBTableType.EnumerationArea));

            return stream.ToString();
        }

        /// <summary>
        /// Compiles a Preference Point - written to the Preference Area
        /// </summary>
        /// <param name="point">the preference point to be compiled</param>
        /// <returns>the stream representing a Preference Point</returns>
        private string CompilePreferencePoint(IPoint point)
        {
            // Builds one preference record: type byte, APP_DataPoints offset,
            // PreferenceReferencePageArea offset, number of associated states, firmware code, then
            // the DisplayAreas and EnumerationArea offsets; no address book reference is written.
            StringBuilder stream = new StringBuilder();
            IPreferenceDataPoint preDp = point.DataPoint as IPreferenceDataPoint;
            ICompile tempDP = preDp as ICompile;
            ICompilableCharactersInfo chrTool = (_application.Display.CharactersInfo as ICompilableCharactersInfo);

            //Write DataType
            int dataType = 0x80;
            // Preference points are always marked writable; password level 2 gives 0x80 | 0x40 =
            // 0xC0.
            dataType |= ((preDp.PasswordLevel.Id) << 5);
            stream.Append(chrTool.ToHex(dataType, 2));

            //Write the Display Reference offset
            stream.Append(tempDP.GetOffset(eDBTableType.APP_DataPoints));

            //Write the Preference References
            stream.Append(tempDP.GetOffset(eDBTableType.PreferenceReferencePageArea));

            stream.Append(chrTool.ToHex(preDp.CountAssociatedStates, 2));

            // The referenced item must implement IFirmwareItem; its code is written as a
            // two-character field.
            stream.Append(chrTool.ToHex((preDp.ReferencedItem as IFirmwareItem).FirmwareCode, 2));

            stream.Append(tempDP.GetOffset(eDBTableType.DisplayAreas));
            stream.Append(tempDP.GetOffset(eDBTableType.EnumerationArea));

            return stream.ToString();
        }

        /// <summary>
        /// Compiles a System Point
        /// </summary>
        /// <param name="point">the system point to compile</param>
        /// <returns>the stream representing the System Point</returns>
        private string CompileSystemPoint(IPoint point)
        {
            // Builds one system record: type byte, APP_DataPoints offset, a four-character
            // firmware code, a run of constant fields, the DisplayAreas offset, then the minimum
            // and maximum.
            StringBuilder stream = new StringBuilder();
            ISystemDataPoint sysDP = point.DataPoint as ISystemDataPoint;
            ICompile tempSystemDP = sysDP as ICompile;
            ICompilableCharactersInfo chrTool = (_application.Display.CharactersInfo as ICompilableCharactersInfo);

            int dataType = 0x80;
            dataType |= (sysDP.PasswordLevel.Id) << 5;
            // The size field is the number of characters in the text form of the maximum: a
            // maximum of 1000 gives 4, so with password level 0 the byte is 0x80 | 0x10 = 0x90.
            dataType |= (sysDP.ReferencedItem.Max.ToString().Length << 2);

            stream.Append(chrTool.ToHex(dataType, 2));

            //Write the Display reference (always NULL)
            stream.Append(tempSystemDP.GetOffset(eDBTableType.APP_DataPoints));
            // The firmware code is four characters wide here, against two in the preference
            // record.
            stream.Append(chrTool.ToHex((sysDP.ReferencedItem as IFirmwareItem).FirmwareCode, 4));

            //Statuses (always NULL)
            stream.Append("00");
            stream.Append("00");
            stream.Append("FFFF");
            stream.Append("00");
            stream.Append("00");
            stream.Append("FFFF");
            stream.Append("FFFF");
            stream.Append("FFFF");

            stream.Append(tempSystemDP.GetOffset(eDBTableType.DisplayAreas));
            // The bounds are cast to long before formatting, and each takes four characters.
            stream.Append(chrTool.ToHex((long)sysDP.Min, 4));
            stream.Append(chrTool.ToHex((long)sysDP.Max, 4));

            return stream.ToString();
        }

        /// <summary>
        /// Compiles a String Point into its byte representation in the IPStringArea
        /// </summary>
        /// <param name="point">the string point to compile</param>
        /// <returns>the stream representing the String Point</returns>
        private string CompileStringPoint(IPoint point)
        {
            // Builds one string record: string type, size, a four-character address book reference
            // and the DisplayAreas offset.
            StringBuilder stream = new StringBuilder();
            ICompilableStringDataPoint stringDP = point.DataPoint as ICompilableStringDataPoint;
            ICompilableCharactersInfo chrTool = (_application.Display.CharactersInfo as ICompilableCharactersInfo);

            //Write the StringType enum
            stream.Append(chrTool.ToHex((int)stringDP.StringType, 2));

            // Any type other than TextString gets one extra character, so an item of length 32
            // with such a type is written with size 33.
            int size = stringDP.ReferencedItem.Length;
            /**
             * The number of characters in a Text String (WCHARs) can
             * be 32 while that with a Password, it can be 33 (since the last char is
             * a NULL character)
             */
            if (stringDP.StringType != ePropertyType.TextString)
            {
                 size++;
            }

            stream.Append(chrTool.ToHex(size, 2));

            string appRef = _ctrlAppDictionary.GetApplicationReference(stringDP.ItemKey);
            if (appRef.Length == 0)
            {
                appRef = "FFFF";
            }

            if (appRef.Length < 4)
            {
                // Short references are left-padded with zeros, so "1A" becomes "001A"; longer ones
                // are kept as they are.
                appRef = appRef.PadLeft(4, '0');
            }

            stream.Append(appRef);
            stream.Append((stringDP as ICompile).GetOffset(eDBTableType.DisplayAreas));

            return stream.ToString();
        }

        /// <summary>
        /// Picks a display reference by the key's first letter: "C" reads it from an IContact and
        /// "A" from an IContactProperty, while "F" or any other letter yields an empty string. For
        /// C and A keys, obj must be of the matching type.
        /// </summary>
        public string GetResourceReferenceByKey(string key, object obj)
        {
            if (key.StartsWith("C"))
            {
                return (obj as IContact).DisplayReference;
            }
            else if (key.StartsWith("A"))
            {
                return (obj as IContactProperty).DisplayReference;
            }
            else if (key.StartsWith("F"))
            {
                // Firmware Items are captured in the ControlStorePointsArea
                return "";
            }
            else
            {
                // Nothing to do for Starting Parameters as they're not referenced
                //in the AddressBook
                return "";
            }            
        }

        /// <summary>
        /// Builds the fixed-layout logic record for an LED condition: two zero bytes, the address
        /// book reference of the condition's source and twelve zero characters. Compile calls it
        /// only for sources that are not pages, and an unknown source ID is written as "FFFF".
        /// </summary>
        private string CompileLedConditionDataPoint(ILedCondition condition)
        {
            StringBuilder stream = new StringBuilder();

            //Data Type - always NULL
            stream.Append("00");
            //Display Reference from Display Area - always NULL
            stream.Append("00");

            //Write the Reference Item in the Address book
            string appRef = _ctrlAppDictionary.GetApplicationReference(condition.Source.SourceID);
            if (appRef.Equals(""))
            {
                appRef = "FFFF"; //NULL value
            }

            stream.Append(appRef);

            //Write Statuses - All these are always NULL for a Ledconditions for which the source is not page.
            //Invalid Value, Characters and Background Color
            stream.Append("000000000000");

            //Leave remainder of the stream to be filled in on the device side.

            return stream.ToString();
        }

        /// <summary>
        /// Same layout as the LED condition record, keyed by the ID of the task's target; Compile
        /// calls it only for targets that are not pages.
        /// </summary>
        private string CompileTaskDataPoint(IApplicationTask task)
        {
            StringBuilder stream = new StringBuilder();

            //Data Type - always NULL
            stream.Append("00");
            //Display Reference from Display Area - always NULL
            stream.Append("00");

            //Write the Reference Item in the Address book
            string appRef = _ctrlAppDictionary.GetApplicationReference(task.Target.TargetID);
            if (appRef.Equals(""))
            {
                appRef = "FFFF"; //NULL value
            }

            stream.Append(appRef);

            //Write Statuses - All these are always NULL for a Tasks for which the target is not page.
            //Invalid Value, Characters and Background Color
            stream.Append("000000000000");

            return stream.ToString();
        }

        #endregion

        #region Logger Methods

        /// <summary>
        /// Reads the areas back from _container rather than from the builders of the last Compile,
        /// and lists each area with its length in bytes, taken as half its character count.
        /// </summary>
        private StringBuilder _getTextualLog()
        {
            if (_logEnabled)
            {
                StringBuilder textLog = new StringBuilder();
                string area;
                area = _container.GetArea(eDBTableType.N1Area).ToString();
                // A 40-character area is reported as 20.
                textLog.AppendLine("N1Area (" + (area.Length >> 1) + ") = " + area);

                area = _container.GetArea(eDBTableType.N2Area).ToString();
                textLog.AppendLine("N2Area (" + (area.Length >> 1) + ") = " + area);

                area = _container.GetArea(eDBTableType.N4Area).ToString();
                textLog.AppendLine("N4Area (" + (area.Length >> 1) + ") = " + area);

                area = _container.GetArea(eDBTableType.FPArea).ToString();
                textLog.AppendLine("FPArea (" + (area.Length >> 1) + ") = " + area);

                area = _container.GetArea(eDBTableType.LogicArea).ToString();
                textLog.AppendLine("LogicArea (" + (area.Length >> 1) + ") = " + area);

                area = _container.GetArea(eDBTableType.PreferenceArea).ToString();
                textLog.AppendLine("PreferenceArea (" + (area.Length >> 1) + ") = " + area);

                area = _container.GetArea(eDBTableType.SystemArea).ToString();
                textLog.AppendLine("SystemArea (" + (area.Length >> 1) + ") = " + area);

                area = _container.GetArea(eDBTableType.IPStringArea).ToString();
                textLog.AppendLine("IPString Area (" + (area.Length >> 1) + ") = " + area);

                return textLog;
            }
            else
            {
                // Returned instead of a log when the last Compile ran with logging off, or before
                // any Compile.
                return new StringBuilder("DataPoint Area Logger not enabled");
            }
        }

        /// <summary>
        /// Lists the same areas and lengths as the text log, each wrapped in an Area element whose
        /// Type attribute is the eDBTableType name.
        /// </summary>
        private StringBuilder _getXMLLog()
        {
            if (_logEnabled)
            {
                StringBuilder XMLGram = new StringBuilder();
                string area;
                area = _container.GetArea(eDBTableType.N1Area).ToString();
                XMLGram.AppendLine("<Area Type='" + eDBTableType.N1Area + "' Length='" + (area.Length >> 1) + "'>" + area + "</Area>");

                area = _container.GetArea(eDBTableType.N2Area).ToString();
                XMLGram.AppendLine("<Area Type='" + eDBTableType.N2Area + "' Length='" + (area.Length >> 1) + "'>" + area + "</Area>");

                area = _container.GetArea(eDBTableType.N4Area).ToString();
                XMLGram.AppendLine("<Area Type='" + eDBTableType.N4Area + "' Length='" + (area.Length >> 1) + "'>" + area + "</Area>");

                area = _container.GetArea(eDBTableType.FPArea).ToString();
                XMLGram.AppendLine("<Area Type='" + eDBTableType.FPArea + "' Length='" + (area.Length >> 1) + "'>" + area + "</Area>");

                area = _container.GetArea(eDBTableType.LogicArea).ToString();
                XMLGram.AppendLine("<Area Type='" + eDBTableType.LogicArea + "' Length='" + (area.Length >> 1) + "'>" + area + "</Area>"); ;

                area = _container.GetArea(eDBTableType.PreferenceArea).ToString();
                XMLGram.AppendLine("<Area Type='" + eDBTableType.PreferenceArea + "' Length='" + (area.Length >> 1) + "'>" + area + "</Area>");

                area = _container.GetArea(eDBTableType.SystemArea).ToString();
                XMLGram.AppendLine("<Area Type='" + eDBTableType.SystemArea + "' Length='" + (area.Length >> 1) + "'>" + area + "</Area>");

                area = _container.GetArea(eDBTableType.IPStringArea).ToString();
                XMLGram.AppendLine("<Area Type='" + eDBTableType.IPStringArea + "' Length='" + (area.Length >> 1) + "'>" + area + "</Area>");

                return XMLGram;
            }
            else
            {
                return new StringBuilder("<!-- DataPoint Area Logger not enabled -->");
            }
        }

        #endregion
    }
}
