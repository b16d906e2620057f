using System;
using System.Collections.Generic;
using System.Xml;
using System.Xml.XPath;

using JALBERIO.Common.Devices;   //eUnitType
using JALBERIO.Common.Items;
using JALBERIO.Common.Types;
using JALBERIO.Common.Resources;
using JALBERIO.FX.Objects.Items;
using JALBERIO.Common.Objects;
using JALBERIO.Common.Objects.Items;
using JALBERIO.Common.Application.Compiler;

using JALBERIO.Utilities.Cloning;
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Common.Signals;

namespace JALBERIO.FX.Objects.XTXP
{
    /// <summary>
    /// Represents an instance of an XP10x module
    /// Modules are defined through XML files shipped with the Foundation
    /// Stored in the XTXTP\XP10XInfo folder defined in the XP10xConfiguration file
    /// XP100 modules algorithm objects are implemented in FW
    /// </summary>
    [Serializable]
    public class XPModule : IXPModule
    {
        #region ConstantsProject.v3
        private const string XML_ELEM_OBJ_AI = "AI";
        private const string XML_ELEM_OBJ_AO = "AO";
        private const string XML_ELEM_OBJ_DI = "DI";
        private const string XML_ELEM_OBJ_DO = "DO";
        private const string XML_ELEM_OBJ_ATTS = "Attributes";
        private const string XML_ELEM_OBJ_INREFS = "InReferences";
        private const string XML_ELEM_OBJ_OUTREFS = "OutReferences";
        private const string XML_ELEM_ITEM_SNVT_ID = "SNVTType";
        private const string XML_ELEM_ATT_DEFAULT_VALUE = "DefaultValue";
        private const string XML_ELEM_ATT_MIN = "Min";
        private const string XML_ELEM_ATT_MAX = "Max";

        /// <summary>
        /// Point names are formed as "Analog (" + index + ") Value". Example: index 4 gives "Analog
        /// (4) Value".
        /// </summary>
        private const string XPPOINT_NAME_ANALOG = "Analog (";
        private const string XPPOINT_NAME_BINARY = "Binary (";
        private const string XPPOINT_NAME_VALUE = ") Value";
        private const string AIPOINTS_SIGNAL_SETUP = "AISetup";
        private const string AOPOINTS_SIGNAL_SETUP = "AOSetup";

        /// <summary>
        /// This module always gets a signal type list. For other modules SignalTypes stays null
        /// unless their XML holds AI or AO setup sections.
        /// </summary>
        private const string XTXP_ANALOG_MODULE = "XP102";
        #endregion

        #region Module fields
        string msName;       //friendly name of module (sensor_xp10...)

        byte mbtNumAIs;     //count and average points
        byte mbtNumAOs;
        byte mbtNumDIs;     //high/low points
        byte mbtNumDOs;

        List<IXPPoint> moInputs;
        List<IXPPoint> moOutputs;
        List<IXPPoint> moPoints;

        string msCompList;
        string msTypeID;
        int msNameIndex;

        /// <summary>
        /// Contains list of one ore more signal setup available. For example "Voltage 0 to 10 V".
        /// </summary>
        List<ISignalType> moSignalTypes;
        #endregion

        #region Constructors
        //load module parameters from XML
        public XPModule(string name, string path, byte NumAIs, byte NumAOs, byte NumDIs, byte NumDOs,int index)
        {
            msName = name;
            // Example: path "C:\\X\\" and name "XP102" give "C:\\X\\XP102\\XP102.xml". The path
            // must end with a separator.
            string filename = path + name + "\\" + name + ".xml";
            if (name == XTXP_ANALOG_MODULE) // If equal XP102 create moSignalTypes list
            {
                moSignalTypes = new List<ISignalType>();
            }
            // The name index keeps counting across AI, AO, DI and DO in that order, so point names
            // are unique within the module but ObjIndex restarts at 1 for each kind.
            this.msNameIndex = index;
            this.mbtNumAIs = NumAIs;
            this.mbtNumAOs = NumAOs;
            this.mbtNumDIs = NumDIs;
            this.mbtNumDOs = NumDOs;
            this.moInputs = new List<IXPPoint>();
            this.moOutputs = new List<IXPPoint>();
            this.moPoints = new List<IXPPoint>();
            string ioname;

            //instantiate inputs
            if (NumAIs > 0)
            {
                pLoadSignalTypes(filename, XML_ELEM_OBJ_AI);
                for (int i = 0; i <= NumAIs - 1; i++)
                {
                    // The file is parsed again for every point, so each point gets its own
                    // attribute instances. As a side effect, msTypeID and msCompList are set
                    // before the points are built.
                    ObjectItemList<IStandardAttribute> atts = pLoadAtts(filename, XML_ELEM_OBJ_AI);
                    ioname = XPPOINT_NAME_ANALOG + msNameIndex.ToString() + XPPOINT_NAME_VALUE;

                    // Only the first analog input name is lower-cased.
                    if (i == 0)
                        ioname = ioname.ToLower();

                    XPInputPoint xppoint = new XPInputPoint(ioname, atts, msTypeID, eChannelType.Analog, msName);
                    xppoint.ObjIndex = i + 1;
                    this.moInputs.Add(xppoint);
                    this.moPoints.Add(xppoint);
                    msNameIndex++;
                }
            }
            //instantiate outputs
            if (NumAOs > 0)
            {
                pLoadSignalTypes(filename, XML_ELEM_OBJ_AO);
                for (int i = 0; i <= NumAOs - 1; i++)
                {
                    ObjectItemList<IStandardAttribute> atts = pLoadAtts(filename, XML_ELEM_OBJ_AO);
                    ioname = XPPOINT_NAME_ANALOG + msNameIndex.ToString() + XPPOINT_NAME_VALUE;
                    XPOutputPoint xppoint = new XPOutputPoint(ioname, atts, msCompList, eChannelType.Analog, msName);
                    xppoint.ObjIndex = i + 1;
                    this.moOutputs.Add(xppoint);
                    this.moPoints.Add(xppoint);
                    msNameIndex++;
                }
            }
            if (NumDIs > 0)
            {
                for (int i = 0; i <= NumDIs - 1; i++)
                {
                    ObjectItemList<IStandardAttribute> atts = pLoadAtts(filename, XML_ELEM_OBJ_DI);
                    ioname = XPPOINT_NAME_BINARY + msNameIndex.ToString() + XPPOINT_NAME_VALUE;
                    XPInputPoint xppoint = new XPInputPoint(ioname, atts, msTypeID, eChannelType.Digital, msName);
                    xppoint.ObjIndex = i + 1;
                    this.moInputs.Add(xppoint);
                    this.moPoints.Add(xppoint);
                    msNameIndex++;
                }
            }
            if (NumDOs > 0)
            {
                for (int i = 0; i <= NumDOs - 1; i++)
                {
                    ObjectItemList<IStandardAttribute> atts = pLoadAtts(filename, XML_ELEM_OBJ_DO);
                    ioname = XPPOINT_NAME_BINARY + msNameIndex.ToString() + XPPOINT_NAME_VALUE;
                    XPOutputPoint xppoint = new XPOutputPoint(ioname, atts, msCompList, eChannelType.Digital, msName);
                    xppoint.ObjIndex = i + 1;
                    this.moOutputs.Add(xppoint);
                    this.moPoints.Add(xppoint);
                    msNameIndex++;
                }
            }
        }

        #endregion

        #region properties

        /// <summary>
        /// Returns the model name of the XPModule
        /// </summary>
        public string Name
        {
            get { return msName; }
        }

        /// <summary>
        /// Returns the number of Analog Inputs that are supported by this module model
        /// </summary>
        public byte NumAIs
        {
            get { return mbtNumAIs; }
        }

        /// <summary>
        /// Returns the number of Analog Outputs that are supported by this module model
        /// </summary>
        public byte NumAOs
        {
            get { return mbtNumAOs; }
        }

        /// <summary>
        /// Returns the number of Digital Inputs that are supported by this module model
        /// </summary>
        public byte NumDIs
        {
            get { return mbtNumDIs; }
        }

        /// <summary>
        /// Returns the number of Digital Outputs that are supported by this module model
        /// </summary>
        public byte NumDOs
        {
            get { return mbtNumDOs; }
        }

        /// <summary>
        /// Returns the collection of Input points for this instance of the module
        /// </summary>
        public JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IXPPoint> XPInputPoints
        {
            get
            {
                return new ReadOnlyList<IXPPoint>(this.moInputs);
            }
        }

        /// <summary>
        /// Returns the collection of XPOutputPoints for this module instance
        /// </summary>
        public JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IXPPoint> XPOutputPoints
        {
            get
            {
                return new ReadOnlyList<IXPPoint>(this.moOutputs);
            }
        }

        /// <summary>
        /// Contains list of one ore more signal setup available.
        /// </summary>
        public List<ISignalType> SignalTypes
        {
            get { return moSignalTypes; }
        }

        public JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IXPPoint> XPPoints
        {
            get
            {
                return new ReadOnlyList<IXPPoint>(this.moPoints);
            }
        }

        #endregion

        #region private methods
        private ObjectItemList<IStandardAttribute> pLoadAtts(string filename, string IOtype)
        {
            //local vars
            XmlDocument dom;
            XmlElement ePointXML;

            ObjectItemList<IStandardAttribute> xpPointAttrs = new ObjectItemList<IStandardAttribute>();

            //access the XML file from the moduleXML path and filename
            //using an XmlDocument object
            dom = new XmlDocument();
            // A null resolver keeps the loader from fetching external entities or DTDs.
            dom.XmlResolver = null;
            dom.Load(filename);
            //use the DOM to get root element
            ePointXML = dom.DocumentElement;
            //get points chunk
            ePointXML = (XmlElement)ePointXML.SelectSingleNode(IOtype);

            if (ePointXML != null && ePointXML.ChildNodes.Count > 0)
            {
                //get point atts chunk
                XmlElement eAttsXML = (XmlElement)ePointXML.SelectSingleNode(XML_ELEM_OBJ_ATTS);
                if (eAttsXML != null && eAttsXML.ChildNodes.Count > 0)
                    pBuildAtts(xpPointAttrs, eAttsXML);

                // An AI or DI section must contain OutReferences. If it is missing, the loop
                // throws a NullReferenceException. When several Value children exist, the last one
                // wins.
                if (ePointXML.Name == XML_ELEM_OBJ_AI | ePointXML.Name == XML_ELEM_OBJ_DI)
                {
                    eAttsXML = (XmlElement)ePointXML.SelectSingleNode(XML_ELEM_OBJ_OUTREFS);
                    foreach (XmlNode eElem in eAttsXML.ChildNodes)
                    {
                        if (eElem.Name == "Value")
                            this.msTypeID = eElem.FirstChild.Value;
                    }
                }
                if (ePointXML.Name == XML_ELEM_OBJ_AO | ePointXML.Name == XML_ELEM_OBJ_DO)
                {
                    eAttsXML = (XmlElement)ePointXML.SelectSingleNode(XML_ELEM_OBJ_INREFS);
                    // An AO or DO section must contain InReferences with a nested text node.
                    this.msCompList = eAttsXML.FirstChild.FirstChild.Value;
                }
            }
            return xpPointAttrs;
        }

        private void pLoadSignalTypes(string filename, string IOtype)
        {
            ObjectItemList<StandardAttribute> xpPointAttrs = new ObjectItemList<StandardAttribute>();

            //access the XML file from the moduleXML path and filename
            //using an XmlDocument object
            XmlDocument dom = new XmlDocument();
            dom.XmlResolver = null;
            dom.Load(filename);

            //use the DOM to get root element
            XmlElement eModuleXML = dom.DocumentElement;

            // Get the signal type for analog input.
            XmlElement eAnalogInputSignalSetup;
            ISignalType analogInputSignalSetup;
            if (IOtype == XML_ELEM_OBJ_AI)
            {
                //get points chunk
                eAnalogInputSignalSetup = (XmlElement)eModuleXML.SelectSingleNode(AIPOINTS_SIGNAL_SETUP);

                if (eAnalogInputSignalSetup != null)
                {
                    foreach (XmlNode eSignalSetup in eAnalogInputSignalSetup.ChildNodes)
                    {
                        // For the current snvt build orb
                        analogInputSignalSetup = TypeBuilder.GetInstance().BuildAnalogSignal(eSignalSetup.Name);
                        if (this.moSignalTypes == null)
                            this.moSignalTypes = new List<ISignalType>();
                        this.moSignalTypes.Add(analogInputSignalSetup);
                    }
                }
            }
            
            // Get the signal type for analog output.
            XmlElement eAnalogOutputSignalSetup;
            ISignalType analogOutputSignalSetup;
            if (IOtype == XML_ELEM_OBJ_AO)
            {
                eAnalogOutputSignalSetup = (XmlElement)eModuleXML.SelectSingleNode(AOPOINTS_SIGNAL_SETUP);
                if (eAnalogOutputSignalSetup != null)
                {
                    foreach (XmlNode eSignalSetup in eAnalogOutputSignalSetup.ChildNodes)
                    {
                        // For the current snvt build orb
                        analogOutputSignalSetup = TypeBuilder.GetInstance().BuildAnalogSignal(eSignalSetup.Name);
                        if (this.moSignalTypes == null)
                            this.moSignalTypes = new List<ISignalType>();
                        this.moSignalTypes.Add(analogOutputSignalSetup);
                    }
                }
            }
        }

        private void pBuildAtts(ObjectItemList<IStandardAttribute> xpPointAttrs, XmlElement AttsEl)
        {
            string name = null;
            string dVal = null;
            Object typeObj = null;
            TypeBuilder tb = TypeBuilder.GetInstance();

            int min, max;
            foreach (XmlNode el in AttsEl.ChildNodes)
            {
                name = el.Name;
                typeObj = null;
                // min, max and dVal are reset for each attribute.
                dVal = null;
                max = 0; min = 0;
                foreach (XmlNode eChild in el.ChildNodes)
                {
                    switch (eChild.Name)
                    {
                        case XML_ELEM_ITEM_SNVT_ID:
                            string snvt = eChild.FirstChild.Value;
                            typeObj = tb.Build(snvt);
                            break;
                        case XML_ELEM_ATT_DEFAULT_VALUE:
                            dVal = eChild.FirstChild.Value;
                            break;
                        case XML_ELEM_ATT_MAX:
                            max = int.Parse(eChild.FirstChild.Value);
                            break;
                        case XML_ELEM_ATT_MIN:
                            min = int.Parse(eChild.FirstChild.Value);
                            break;
                    }
                }
                // Every attribute needs an SNVTType element. Without it typeObj is null and this
                // line throws.
                FWInfo fwInfo = new FWInfo(eFwDBType.CDB, (byte)((IType)typeObj).Length, 0);
                StandardAttribute stdAtt;
                // Equal min and max, including both being absent as 0, means the attribute is
                // unbounded.
                if (max == min)
                {
                    stdAtt = new StandardAttribute(name, (IType)typeObj, true, fwInfo);
                }
                else
                {
                    stdAtt = new StandardAttribute(name, (IType)typeObj, true, fwInfo, min, max);
                }
                stdAtt.SetDefault(dVal);
                if (stdAtt != null)
                    xpPointAttrs.Add(stdAtt);
            }
        }
        #endregion

    }
}
