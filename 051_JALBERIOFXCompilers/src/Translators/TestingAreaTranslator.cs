/*
 * Turns a device application into a testing database area that holds compiled box flow tests, or
 * into null when no test qualifies. The application's nested containers are walked to collect
 * O_BOXFTEST_ID and O_BALOV_ID objects. A box flow test is kept when its Flow input shares its
 * outer source with a balance override input, and when its eight other inputs and two outputs all
 * reach network items. Each kept test is recorded with its FwID, its test mode and ten item
 * descriptions, whose references come from the shared compiling dictionary. BoxFlowTestCompiler
 * then packs these records into one byte block that is stored in the area's box flow table.
 */
using System.Collections.Generic;

using JALBERIO.Common.Application;
using JALBERIO.Common.Application.Compiler;
using JALBERIO.Common.Items;
using JALBERIO.Common.Macro;
using JALBERIO.Common.Objects;
using JALBERIO.Common.Types;
using JALBERIO.FX.Common.Database;
using JALBERIO.Utilities;
using JALBERIO.Utilities.Converters;
using JALBERIO.Utilities.DesignByContract;
using System;

namespace JALBERIO.FX.Compilers.Translators
{
    using JALBERIO.Utilities.Collections.Generics; // before System.Collections.Generic.IReadOnlyList

    /// <summary>
    /// Area translator for the testing area; the only state it adds is the dictionary that maps
    /// network item keys to application references.
    /// </summary>
    public class TestingAreaTranslator : AreaTranslator
    {
        /// <summary>
        /// These names are matched case-sensitively against item names in pFindInput and
        /// pFindOutput; Flow1, Flow2 and ExhaustFlow name inputs of balance override objects, and
        /// the others belong to box flow test objects.
        /// </summary>
        private const string K_FLOW_INPUT = "Flow";
        private const string K_TEST_ENABLE_INPUT = "TestEnable";
        private const string K_RATEDBOXFLOW_INPUT = "RatedBoxFlow";
        private const string K_EFFSTROKETIME_INPUT = "EffStrokeTime";
        private const string K_STARTING_MODE_INPUT = "StartingMode";
        private const string K_TEST_STROKE_TIME_INPUT = "TestStrokeTime";
        private const string K_STEPS_REQUIRED_INPUT = "StepsRequired";
        private const string K_TEST_HYSTERESIS_INPUT = "TestHysteresis";
        private const string K_SETTLING_TIME_INPUT = "SettlingTime";
        private const string K_TEST_STATUS_OUTPUT = "TestStatus";
        private const string K_ERROR_SUMMARY_OUTPUT = "ErrorSummary";
        private const string K_FLOW_1_INPUT = "Flow1";
        private const string K_FLOW_2_INPUT = "Flow2";
        private const string K_EXHAUST_FLOW_INPUT = "ExhaustFlow";

        /// <summary>
        /// Supplies an application reference string for each network item key;
        /// pCompileItemStructure later parses these strings as hexadecimal 16-bit values.
        /// </summary>
        private ICompilingDictionary m_oReferences;

        public TestingAreaTranslator(FwDatabase db, ICompilingDictionary refereces) : base(db)
        {
            m_oReferences = refereces;
        }

        /// <summary>
        /// Returns null instead of an empty area when no box flow test passes the checks, so
        /// callers must handle a null result. Precondition: source is an IDeviceApplication,
        /// enforced through Check.Assert.
        /// </summary>
        public override DBArea Translate(object source)
        {
            IDeviceApplication oDevApp = source as IDeviceApplication;
            Check.Assert(oDevApp != null, "Source must be an IDeviceApplication");

            DBExtendedArea oDBArea = null;

            IReadOnlyList<BoxFlowObjectCompilingInfo> oBoxFlowObjectCompilingInfoList = pGetBoxFlowObjectCompilingInfoList(oDevApp);
            if (oBoxFlowObjectCompilingInfoList != null && oBoxFlowObjectCompilingInfoList.Count > 0)
            {
                // The area is created only when at least one object qualifies, which also
                // guarantees that Compile receives a list with a first element.
                oDBArea = new DBExtendedArea(78, eDBArea.DB_AREA_TESTING);
                pCompileTestingArea(oDBArea, oBoxFlowObjectCompilingInfoList);
            }

            return oDBArea;
        }

        #region Private Functions

        /// <summary>
        /// Builds one compiling record per qualifying box flow test. An object is skipped when its
        /// test mode is Invalid, or when its Flow input's outer source is neither a network item
        /// nor an output of a non-container object. It is also skipped when any of the other eight
        /// inputs or two outputs fails to reach a network item. Each kept record lists ten items:
        /// the eight inputs in array order, then TestStatus and ErrorSummary.
        /// </summary>
        private IReadOnlyList<BoxFlowObjectCompilingInfo> pGetBoxFlowObjectCompilingInfoList(IDeviceApplication oDevApp)
        {
            IDeviceApplication oCastedDevApp = oDevApp;

            // Retrieve all BoxFlowTest needed Objects from Container
            IDictionary<string, IReadOnlyList<IAppObject>> oObjectDictionary = pGetAppObjectDictionary(
                oCastedDevApp,
                new string[] { "O_BOXFTEST_ID", "O_BALOV_ID" }
            );
            // These indexers always find an entry, because pGetAppObjectDictionary pre-creates a
            // list, possibly empty, for every requested SwID under its upper-case form, which
            // these literals already use.
            IReadOnlyList<IAppObject> oBoxFlowObjectList = oObjectDictionary["O_BOXFTEST_ID"];
            IReadOnlyList<IAppObject> oBalanceOverrideObjectList = oObjectDictionary["O_BALOV_ID"];

            // For each BoxFlowTest Object found...
            List<BoxFlowObjectCompilingInfo> oBoxFlowObjectCompilingInfoList = new List<BoxFlowObjectCompilingInfo>();
            // The Flow input is used only to choose the test mode and to validate the link; it is
            // not stored among the compiled items.
            foreach (IAppObject oBoxFlowObject in oBoxFlowObjectList)
            {
                // ... get inputs Sources linked...
                ISource oFlowSource = pGetBoxFlowTestInputLinkedSource(oBoxFlowObject, K_FLOW_INPUT);
                // ... get TestMode ...
                eBoxFlowTestMode eTestMode = pGetBoxFlowTestMode(oFlowSource, oBalanceOverrideObjectList);
                // ... and verify it is valid ...
                if (eTestMode != eBoxFlowTestMode.Invalid)
                {
                    // ... check if Flow input is linked to a valid netwotk item...
                    if ((oFlowSource is INetworkItem || pIsValidAppObjectOutput(oFlowSource)) == false)
                        continue; // ... if not... Next BoxFlowTest Object!

                    // ... all inputs and outputs Sources...
                    ISource[] arrInputsSources = new ISource[]
                    {
                        pGetBoxFlowTestInputLinkedSource(oBoxFlowObject, K_TEST_ENABLE_INPUT),
                        pGetBoxFlowTestInputLinkedSource(oBoxFlowObject, K_RATEDBOXFLOW_INPUT),
                        pGetBoxFlowTestInputLinkedSource(oBoxFlowObject, K_EFFSTROKETIME_INPUT),
                        pGetBoxFlowTestInputLinkedSource(oBoxFlowObject, K_STARTING_MODE_INPUT),
                        pGetBoxFlowTestInputLinkedSource(oBoxFlowObject, K_TEST_STROKE_TIME_INPUT),
                        pGetBoxFlowTestInputLinkedSource(oBoxFlowObject, K_STEPS_REQUIRED_INPUT),
                        pGetBoxFlowTestInputLinkedSource(oBoxFlowObject, K_TEST_HYSTERESIS_INPUT),
                        pGetBoxFlowTestInputLinkedSource(oBoxFlowObject, K_SETTLING_TIME_INPUT)
                    };

                    // Outputs are followed forward to the first network item reached, whereas
                    // inputs are followed backward to their outermost source.
                    ITarget[] arrInputsTargets = new ITarget[]
                    {
                        pGetBoxFlowTestOutputLinkedNetworkItem(oBoxFlowObject, K_TEST_STATUS_OUTPUT),
                        pGetBoxFlowTestOutputLinkedNetworkItem(oBoxFlowObject, K_ERROR_SUMMARY_OUTPUT)
                    };

                    // ... check if inputs and outputs are linked to valid netwotk items...
                    if (pCheckMandatories(arrInputsSources, arrInputsTargets) == false)
                        continue; // ... if not... Next BoxFlowTest Object!

                    // ... if true... add to compiling list!

                    BoxFlowObjectCompilingInfo oBoxFlowObjectCompilingInfo = new BoxFlowObjectCompilingInfo(
                        (oBoxFlowObject as INativeObject).FwID,
                        eTestMode
                    );
                    // The record is added before its items are filled in; because the list holds
                    // it by reference, the later AddItemInfo calls still show up through the list.
                    oBoxFlowObjectCompilingInfoList.Add(oBoxFlowObjectCompilingInfo);

                    // ... add Sources...
                    foreach (ISource oSource in arrInputsSources)
                    {
                        // The cast cannot fail here, because pCheckMandatories has already
                        // rejected any null or non-network-item source.
                        INetworkItem oNetworkItem = (INetworkItem)oSource;
                        // The reference is looked up by item key; pCompileItemStructure parses it
                        // in base 16, so text that is not hexadecimal or that overflows Int16
                        // makes compilation throw.
                        string strApplicationReference = m_oReferences.GetApplicationReference(oNetworkItem.Key);

                        // The network item's Name becomes the record's description, which
                        // pCompileItemStructure later writes as the 16-byte name field.
                        BoxFlowItemCompilingInfo oItemCompilingInfo = new BoxFlowItemCompilingInfo(
                            strApplicationReference,
                            oNetworkItem.Name,
                            oNetworkItem.Type,
                            oNetworkItem.Direction,
                            oNetworkItem.IsPermanent
                        );

                        oBoxFlowObjectCompilingInfo.AddItemInfo(oItemCompilingInfo);
                    }

                    // ... and Targets...
                    foreach (ITarget oTarget in arrInputsTargets)
                    {
                        // Same conversion as for sources; the cast holds for the same reason,
                        // since pCheckMandatories also checked every target.
                        INetworkItem oNetworkItem = (INetworkItem)oTarget;
                        string strApplicationReference = m_oReferences.GetApplicationReference(oNetworkItem.Key);

                        BoxFlowItemCompilingInfo oItemCompilingInfo = new BoxFlowItemCompilingInfo(
                            strApplicationReference,
                            oNetworkItem.Name,
                            oNetworkItem.Type,
                            oNetworkItem.Direction,
                            oNetworkItem.IsPermanent
                        );

                        oBoxFlowObjectCompilingInfo.AddItemInfo(oItemCompilingInfo);
                    }
                }
            }
            // Returned as a read-only wrapper; when nothing qualifies the result is an empty list,
            // not null.
            return new ReadOnlyList<BoxFlowObjectCompilingInfo>(oBoxFlowObjectCompilingInfoList);
        }

        /// <summary>
        /// Requires every entry in both arrays to be non-null and a network item; the first entry
        /// that fails ends the check with false.
        /// </summary>
        private bool pCheckMandatories(ISource[] arrSources, ITarget[] arrTargets)
        {
            foreach (ISource oSource in arrSources)
            {
                if (oSource == null)
                    return false;
                if (!(oSource is INetworkItem))
                    return false;
            }

            foreach (ITarget oTarget in arrTargets)
            {
                if (oTarget == null)
                    return false;
                if (!(oTarget is INetworkItem))
                    return false;
            }
            return true;
        }

        /// <summary>
        /// Accepts a source only when it is an object item with Output direction whose owning
        /// object is not a container element.
        /// </summary>
        private bool pIsValidAppObjectOutput(ISource oSource)
        {
            // First criteria: it must be a valid AppObject Output.
            IObjectItem oItem = oSource as IObjectItem;
            if (oItem == null)
                return false;

            // Second criteria: it musn't be an IContainerElement Object.
            return (oItem.Direction == eDirection.Output && (oItem.ContainerObject is IContainerElement) == false);
        }

        /// <summary>
        /// Searches the balance override objects in list order, checking Flow1, then Flow2, then
        /// ExhaustFlow within each one. The first input whose outer source is the same instance as
        /// the flow source decides the mode. For example, if the first override links Flow2 to that
        /// source and a second links ExhaustFlow to it, the result is Flow2SharedSource. With no
        /// match, or with an empty list, the mode stays Invalid.
        /// </summary>
        private eBoxFlowTestMode pGetBoxFlowTestMode(ISource oFlowInputLinkedSource, IReadOnlyList<IAppObject> oBalanceOverrideObjectList)
        {
            eBoxFlowTestMode eBoxFlowTestMode = eBoxFlowTestMode.Invalid;
            foreach (IAppObject oBalanceOverrideObject in oBalanceOverrideObjectList)
            {
                // The comparison is by reference, so two distinct source objects that describe the
                // same signal do not match.
                if (oFlowInputLinkedSource == pGetBalanceOverrideInputLinkedSource(oBalanceOverrideObject, K_FLOW_1_INPUT))
                {
                    eBoxFlowTestMode = eBoxFlowTestMode.Flow1SharedSource;
                    break;
                }

                if (oFlowInputLinkedSource == pGetBalanceOverrideInputLinkedSource(oBalanceOverrideObject, K_FLOW_2_INPUT))
                {
                    eBoxFlowTestMode = eBoxFlowTestMode.Flow2SharedSource;
                    break;
                }

                if (oFlowInputLinkedSource == pGetBalanceOverrideInputLinkedSource(oBalanceOverrideObject, K_EXHAUST_FLOW_INPUT))
                {
                    eBoxFlowTestMode = eBoxFlowTestMode.ExhaustFlowSharedSource;
                    break;
                }
            }
            return eBoxFlowTestMode;
        }

        /// <summary>
        /// Resolves a named input of a box flow test to its outermost linked source. Precondition:
        /// the object has an input with exactly this name, because pGetOuterLinkedSource reads
        /// Source from the target it receives.
        /// </summary>
        private ISource pGetBoxFlowTestInputLinkedSource(IAppObject oBoxFlowObject, string strInputName)
        {
            // SwID is compared case-insensitively here, matching the case-insensitive grouping in
            // pPopulateAppObjectDictionary.
            Check.Assert(string.Compare(oBoxFlowObject.SwID, "O_BOXFTEST_ID", true) == 0,
                "\"oBoxFlowObject\" parameter must be a BoxFlowTest Object");

            IApplicationItem oInputItem = pFindInput(oBoxFlowObject, strInputName);
            return pGetOuterLinkedSource(oInputItem as ITarget);
        }

        /// <summary>
        /// Resolves a named output to the first network item found downstream, or to null when none
        /// is reachable.
        /// </summary>
        private ITarget pGetBoxFlowTestOutputLinkedNetworkItem(IAppObject oBoxFlowObject, string strOutputName)
        {
            Check.Assert(string.Compare(oBoxFlowObject.SwID, "O_BOXFTEST_ID", true) == 0,
                "\"oBoxFlowObject\" parameter must be a BoxFlowTest Object");

            IApplicationItem oOutputItem = pFindOutput(oBoxFlowObject, strOutputName);
            return pGetOuterLinkedNetworkItemTarget(oOutputItem as ISource);
        }

        /// <summary>
        /// Same resolution as for box flow test inputs, applied to the Flow1, Flow2 and ExhaustFlow
        /// inputs of a balance override object.
        /// </summary>
        private ISource pGetBalanceOverrideInputLinkedSource(IAppObject oBalanceOverrideObject, string strInputName)
        {
            Check.Assert(string.Compare(oBalanceOverrideObject.SwID, "O_BALOV_ID", true) == 0,
                "\"oBalanceOverrideObject\" parameter must be a BalanceOverride Object");

            IApplicationItem oInputItem = pFindInput(oBalanceOverrideObject, strInputName);
            return pGetOuterLinkedSource(oInputItem as ITarget);
        }

        /// <summary>
        /// Linear scan using string.Compare, which is case-sensitive and culture-sensitive; returns
        /// the first input whose name matches, or null.
        /// </summary>
        private IApplicationItem pFindInput(IAppObject oAppObject, string strInputName)
        {
            foreach (IApplicationItem oInput in oAppObject.Inputs)
            {
                if (string.Compare(oInput.Name, strInputName) == 0)
                    return oInput;
            }
            return null;
        }

        /// <summary>
        /// Mirrors pFindInput over the object's outputs.
        /// </summary>
        private IApplicationItem pFindOutput(IAppObject oAppObject, string strOutputName)
        {
            foreach (IApplicationItem oOutput in oAppObject.Outputs)
            {
                if (string.Compare(oOutput.Name, strOutputName) == 0)
                    return oOutput;
            }
            return null;
        }

        /// <summary>
        /// Walks backward from a target through its source; while that source is itself a target,
        /// it recurses and keeps the outermost non-null source. Example: network item N feeds
        /// container input C, and C feeds the object's Flow input, so the result is N, not C. A
        /// target with no source yields null.
        /// </summary>
        private ISource pGetOuterLinkedSource(ITarget oTarget)
        {
            ISource oSource = oTarget.Source;
            if (oSource != null)
            {
                ITarget oInputTarget = oSource as ITarget;
                if (oInputTarget != null)
                {
                    ISource oLinkedSource = pGetOuterLinkedSource(oInputTarget);
                    // When the chain ends at an intermediate target that has no source, that
                    // intermediate item is returned rather than null.
                    if (oLinkedSource != null)
                        oSource = oLinkedSource;
                }
            }

            return oSource;
        }

        /// <summary>
        /// Depth-first search over the source's targets, in their order. A target that is a network
        /// item is returned at once; otherwise a target that is also a source is searched
        /// recursively, and the first hit anywhere wins. Returns null when Targets is null or when
        /// no reachable target is a network item.
        /// </summary>
        private ITarget pGetOuterLinkedNetworkItemTarget(ISource oSource)
        {
            if (oSource.Targets == null)
                return null;

            foreach (ITarget oTarget in oSource.Targets)
            {
                if (oTarget is INetworkItem)
                    return oTarget;

                ISource oTargetAsSource = oTarget as ISource;
                if (oTargetAsSource != null)
                {
                    ITarget oTargetSource = pGetOuterLinkedNetworkItemTarget(oTargetAsSource);
                    if (oTargetSource != null)
                        return oTargetSource;
                }
            }

            return null;
        }

        /// <summary>
        /// Groups application objects by SwID. Keys are stored upper-cased, and every requested
        /// SwID gets a list even when no object matches. Passing the same SwID twice, even in
        /// different case, throws from Dictionary.Add. The lists are wrapped read-only only after
        /// population ends.
        /// </summary>
        private IDictionary<string, IReadOnlyList<IAppObject>> pGetAppObjectDictionary(IDeviceApplication oDevApp, string[] arrSwIDs)
        {
            Dictionary<string, IList<IAppObject>> oDictAppObjectList = new Dictionary<string, IList<IAppObject>>();
            foreach (string strSwID in arrSwIDs)
            {
                oDictAppObjectList.Add(strSwID.ToUpper(), new List<IAppObject>());
            }

            // The application is treated as a container, and the recursive walk reaches objects
            // nested at any depth.
            pPopulateAppObjectDictionary(oDevApp as IContainerElement, oDictAppObjectList);

            IDictionary<string, IReadOnlyList<IAppObject>> oDictAppObjectListReadOnly = new Dictionary<string, IReadOnlyList<IAppObject>>();

            foreach (string strSwID in oDictAppObjectList.Keys)
            {
                IList<IAppObject> oAppObjectList = oDictAppObjectList[strSwID];
                oDictAppObjectListReadOnly.Add(strSwID, new ReadOnlyList<IAppObject>(oAppObjectList));
            }
            return oDictAppObjectListReadOnly;
        }

        /// <summary>
        /// Precondition: every entry in AppElements is an IAppObject, because the cast throws
        /// otherwise. An object is added to each list whose key matches its SwID, ignoring case. A
        /// container object is recorded first and then descended into, which gives depth-first
        /// pre-order.
        /// </summary>
        private void pPopulateAppObjectDictionary(IContainerElement oContainerElement, IDictionary<string, IList<IAppObject>> oDictAppObjectList)
        {
            foreach (IApplicationElement oApplicationElement in oContainerElement.AppElements)
            {
                IAppObject oAppObject = (IAppObject)oApplicationElement;

                foreach (string strSwID in oDictAppObjectList.Keys)
                {
                    if (string.Compare(oAppObject.SwID, strSwID, true) == 0)
                        oDictAppObjectList[strSwID].Add(oAppObject);
                }

                IContainerElement oContainerAppObject = oAppObject as IContainerElement;
                if (oContainerAppObject != null)
                    pPopulateAppObjectDictionary(oContainerAppObject, oDictAppObjectList);
            }
        }

        /// <summary>
        /// Stores the whole compiled block as a single byte entry named BoxFlowTest in a new box
        /// flow test table, then attaches that table to the area.
        /// </summary>
        private void pCompileTestingArea(DBArea oDBArea, IReadOnlyList<BoxFlowObjectCompilingInfo> oBoxFlowObjectCompilingInfoList)
        {
            DBTable oBoxFlowTable = (DBTable)DatabaseFactory.CreateTable(eDBTable.DB_AREA_TESTING_BOX_FLOW_TEST);

            BoxFlowTestCompiler oBoxFlowTestCompiler = new BoxFlowTestCompiler();

            byte[] arrCompiledBoxFlowTest = oBoxFlowTestCompiler.Compile(oBoxFlowObjectCompilingInfoList);
            oBoxFlowTable.AddBytes("BoxFlowTest", arrCompiledBoxFlowTest);

            oDBArea.AddTable(oBoxFlowTable);
        }

        #endregion

        #region BoxFlowTest Compiling Information

        /// <summary>
        /// Holds the data of one item to compile: reference, name, type, direction and permanence;
        /// Description returns the name passed as the second constructor argument.
        /// </summary>
        internal class BoxFlowItemCompilingInfo
        {
            private string m_strHexReference = null;
            private string m_strDex = null;
            private IType m_oType = null;
            private eDirection m_eDirection = eDirection.Undefined;
            private bool m_bIsPermanent = false;

            internal BoxFlowItemCompilingInfo(string strHexReference, string strDex, IType oType, eDirection Direction, bool bIsPermanent)
            {
                m_strHexReference = strHexReference;
                m_strDex = strDex;
                m_oType = oType;
                m_eDirection = Direction;
                m_bIsPermanent = bIsPermanent;
            }

            internal string Reference
            {
                get { return m_strHexReference; }
            }

            internal string Description
            {
                get { return m_strDex; }
            }

            internal IType Type
            {
                get { return m_oType; }
            }

            internal eDirection Direction
            {
                get { return m_eDirection; }
            }

            internal bool IsPermanent
            {
                get { return m_bIsPermanent; }
            }
        }

        /// <summary>
        /// Record for one box flow test object: its FwID, its test mode and an ordered item list
        /// that grows only through AddItemInfo.
        /// </summary>
        internal class BoxFlowObjectCompilingInfo
        {
            int m_nFwID;
            eBoxFlowTestMode m_eBoxFlowTestMode;

            private IList<BoxFlowItemCompilingInfo> m_oBoxFlowItemCompilingInfoList = null;

            internal BoxFlowObjectCompilingInfo(int nFwID, eBoxFlowTestMode BoxFlowTestMode)
            {
                m_nFwID = nFwID;
                m_eBoxFlowTestMode = BoxFlowTestMode;
                m_oBoxFlowItemCompilingInfoList = new List<BoxFlowItemCompilingInfo>();
            }

            internal void AddItemInfo(BoxFlowItemCompilingInfo oBoxFlowItemCompilingInfo)
            {
                m_oBoxFlowItemCompilingInfoList.Add(oBoxFlowItemCompilingInfo);
            }

            internal int FwID
            {
                get { return m_nFwID; }
            }

            internal eBoxFlowTestMode BoxFlowTestMode
            {
                get { return m_eBoxFlowTestMode; }
            }

            /// <summary>
            /// Each access builds a new read-only wrapper over the live list, so items added later
            /// are still visible through it.
            /// </summary>
            internal IReadOnlyList<BoxFlowItemCompilingInfo> BoxFlowItemCompilingInfos
            {
                get { return new ReadOnlyList<BoxFlowItemCompilingInfo>(m_oBoxFlowItemCompilingInfoList); }
            }
        }

        #region BoxFlowTest Compilation

        /// <summary>
        /// Serializes the records into a flat block: a 4-byte preamble, then for each object a
        /// 20-byte header followed by one 24-byte structure per item. Multi-byte values are written
        /// by reversing BitConverter output, which yields big-endian order on a little-endian host.
        /// </summary>
        internal class BoxFlowTestCompiler
        {
            /// <summary>
            /// Header layout: bytes 0-1 hold the FwID, bytes 2-3 the item count, and bytes 4-19 a
            /// 16-byte field carrying the test mode in its last two bytes. Convert.ToInt16 throws
            /// OverflowException for values above 32767.
            /// </summary>
            private byte[] pCompileObjectHeader(BoxFlowObjectCompilingInfo oBoxFlowObjectCompilingInfo)
            {
                byte[] arrCompiledBoxFlowTestHeader = new byte[20];

                byte[] arrObjectFwID = new byte[16];
                BitConverter.GetBytes(Convert.ToInt16(oBoxFlowObjectCompilingInfo.FwID)).CopyTo(arrCompiledBoxFlowTestHeader, 0);
                Array.Reverse(arrCompiledBoxFlowTestHeader, 0, 2);

                BitConverter.GetBytes(Convert.ToInt16(oBoxFlowObjectCompilingInfo.BoxFlowItemCompilingInfos.Count)).CopyTo(arrCompiledBoxFlowTestHeader, 2);
                Array.Reverse(arrCompiledBoxFlowTestHeader, 2, 2);

                // Example on a little-endian host: the mode's 16-bit value v enters a zeroed
                // 16-byte buffer as low byte, high byte. Reversing the whole buffer moves it to
                // positions 14-15 as high, low, so after the copy at offset 4 the header has zeros
                // in bytes 4-17 and v in bytes 18-19.
                BitConverter.GetBytes(Convert.ToInt16(oBoxFlowObjectCompilingInfo.BoxFlowTestMode)).CopyTo(arrObjectFwID, 0);
                Array.Reverse(arrObjectFwID);
                arrObjectFwID.CopyTo(arrCompiledBoxFlowTestHeader, 4);

                return arrCompiledBoxFlowTestHeader;
            }

            /// <summary>
            /// Item layout, 24 bytes: flags, size, reference, exponent, a zero byte, type ID, then
            /// a 16-byte name field. The flags byte ORs IsPermanent shifted into bit 2 with the raw
            /// direction value; for example, a permanent item with direction value 1 gives 0x05.
            /// </summary>
            private byte[] pCompileItemStructure(BoxFlowItemCompilingInfo oBoxFlowItemCompilingInfo)
            {
                byte[] arrCompiledBoxFlowTestStructure = new byte[24];
                char[] arrCompiledRefChars = new char[16];

                IType oItemType = oBoxFlowItemCompilingInfo.Type;

                // Parameter Flags
                arrCompiledBoxFlowTestStructure[0] = Convert.ToByte((Convert.ToByte(oBoxFlowItemCompilingInfo.IsPermanent) << 2) | Convert.ToByte(oBoxFlowItemCompilingInfo.Direction));

                // Size in bytes
                arrCompiledBoxFlowTestStructure[1] = (byte)oItemType.Length;

                // Item Reference
                BitConverter.GetBytes(Convert.ToInt16(oBoxFlowItemCompilingInfo.Reference, 16)).CopyTo(arrCompiledBoxFlowTestStructure, 2);
                // The reference is parsed as hexadecimal. For example, "1A2B" becomes 0x1A2B;
                // GetBytes gives 2B 1A on a little-endian host, and the reversal stores 1A 2B at
                // bytes 2-3. Parsing throws for non-hex text or for more than four significant hex
                // digits.
                Array.Reverse(arrCompiledBoxFlowTestStructure, 2, 2);

                // Exponent
                arrCompiledBoxFlowTestStructure[4] = oItemType.TypeInfo.Factor;
                arrCompiledBoxFlowTestStructure[5] = 0;

                // Type ID
                BitConverter.GetBytes(Convert.ToInt16(oBoxFlowItemCompilingInfo.Type.NumericID)).CopyTo(arrCompiledBoxFlowTestStructure, 6);
                // The type ID is stored big-endian in the same way as the reference.
                Array.Reverse(arrCompiledBoxFlowTestStructure, 6, 2);

                // Item name
                string strStructureMnemonic = StringConverter.Mid(oBoxFlowItemCompilingInfo.Description, 0, 16);
                // The name chars land in a 16-char buffer whose unused slots stay '\0'. This copy
                // requires the Mid result to be at most 16 chars, and Convert.ToByte throws for
                // any char above 255.
                strStructureMnemonic.ToCharArray().CopyTo(arrCompiledRefChars, 0);
                for (int nIndex = 0; nIndex < arrCompiledRefChars.Length; nIndex++)
                    arrCompiledBoxFlowTestStructure[nIndex + 8] = Convert.ToByte(arrCompiledRefChars[nIndex]);
                // Reversing the whole field stores the name backwards and right-aligned; "Flow"
                // becomes twelve zero bytes followed by 'w', 'o', 'l', 'F' in bytes 8-23.
                Array.Reverse(arrCompiledBoxFlowTestStructure, 8, 16);

                return arrCompiledBoxFlowTestStructure;
            }

            /// <summary>
            /// Precondition: the list is non-empty, since the totals are read from its first
            /// element, and every record is expected to have as many items as the first. With the
            /// ten items per record built by pGetBoxFlowObjectCompilingInfoList, two objects give 4
            /// + 2*20 + 2*10*24 = 524 bytes.
            /// </summary>
            internal byte[] Compile(IReadOnlyList<BoxFlowObjectCompilingInfo> oBoxFlowObjectCompilingInfoList)
            {
                int nTotalBytes = 0;
                int nObjectsTotalBytes = 0;
                int nParamsTotalBytes = 0;
                int nIndex = 0;

                byte arrParamTotal = 0;
                byte arrObjectTotal = 0;

                byte[] arrCompiledBoxFlowTest = null;

                // Total Params
                arrParamTotal = (byte)oBoxFlowObjectCompilingInfoList.Count;

                // Params total Bytes
                nObjectsTotalBytes = oBoxFlowObjectCompilingInfoList.Count * 20;

                // Object total
                arrObjectTotal = (byte)(oBoxFlowObjectCompilingInfoList[0].BoxFlowItemCompilingInfos.Count * arrParamTotal);

                // Object TOtal bytes
                nParamsTotalBytes = oBoxFlowObjectCompilingInfoList[0].BoxFlowItemCompilingInfos.Count * oBoxFlowObjectCompilingInfoList.Count * 24;

                // Total Bytes in array
                nTotalBytes = 4 + nObjectsTotalBytes + nParamsTotalBytes;

                arrCompiledBoxFlowTest = new byte[nTotalBytes];

                arrCompiledBoxFlowTest[0] = 0x00; // Reserved;
                arrCompiledBoxFlowTest[1] = 0x00; // Reserved;
                // Byte 2 holds the item total (the first record's item count times the record
                // count) and byte 3 the record count; both are cast to byte, so values above 255
                // wrap.
                arrCompiledBoxFlowTest[2] = arrObjectTotal; // Total Items
                arrCompiledBoxFlowTest[3] = arrParamTotal; // Total Params

                // Start compiling
                nIndex = 4;

                // Records are written in list order, each header directly followed by its own
                // items, with nIndex advancing by 20 or 24 bytes per block.
                foreach (BoxFlowObjectCompilingInfo oBoxFlowObjectCompilingInfo in oBoxFlowObjectCompilingInfoList)
                {
                    // Object Header
                    byte[] arrBoxFlowTestCompiledHeader = pCompileObjectHeader(oBoxFlowObjectCompilingInfo);
                    Array.Copy(arrBoxFlowTestCompiledHeader, 0, arrCompiledBoxFlowTest, nIndex, 20);
                    nIndex += 20;

                    foreach (BoxFlowItemCompilingInfo oBoxFlowItemCompilingInfo in oBoxFlowObjectCompilingInfo.BoxFlowItemCompilingInfos)
                    {
                        byte[] arrBoxFlowTestCompiledStructure = pCompileItemStructure(oBoxFlowItemCompilingInfo);
                        Array.Copy(arrBoxFlowTestCompiledStructure, 0, arrCompiledBoxFlowTest, nIndex, 24);
                        nIndex += 24;
                    }
                }

                return arrCompiledBoxFlowTest;
            }
        }

        #endregion

        #endregion
    }
}
