/*
 * Builds GatewayDevice object graphs (device, points, attributes, bindings) from three sources: a
 * full XML description, an APD XML node merged onto a database template, and a PRN profile
 * template. The XML-stream path reads every point, attribute and binding straight from XML, and
 * asks DBase only for change-of-state support and write-command lists. The template paths build
 * points, attributes and bindings from DBase definitions first; the APD path then overlays
 * selections, modes, commands and default values from XML, so the build must run before the
 * update. The firmware type filters which write commands a binding may use, the database path is
 * handed to every binding, and the type builder turns DefaultValue text into typed values.
 */
using System;
using System.Xml ;
using System.Diagnostics ;
using System.Collections.Generic ;
using JALBERIO.FX.Types ;
using JALBERIO.Common.Types ;
using JALBERIO.Common.Items ;
using JALBERIO.Common;
using JALBERIO.Common.Utilities ;
using JALBERIO.Common.Network.N2 ;

namespace JALBERIO.FX.Devices.Gateway
{
    /// <summary>
    /// Holds the firmware type, database path and type builder that are fixed at construction and
    /// shared by every build call on the instance.
    /// </summary>
    public class GatewayDeviceBuilder
    {
        /// <summary>
        /// Firmware type string passed to IsDevFwSupported, so only write commands that this
        /// firmware supports reach a binding's supported list.
        /// </summary>
        private string m_strDevFwType ;
        /// <summary>
        /// Database path handed unchanged to every GwAttributeBinding this builder creates.
        /// </summary>
        private string m_strDbPath = null ;
        /// <summary>
        /// Built from the SNVT file of the database connections; it turns an attribute's SNVTType
        /// into an IType whose CreateValue parses DefaultValue text.
        /// </summary>
        private TypeBuilderEx m_oTypeBuilderEx = null ;

         /// <summary>
        /// Initializes a new instance of the <see cref="GatewayDeviceBuilder"/> class.
        /// </summary>
        /// <param name="strDbPath">The STR db path.</param>
        /// <param name="strDevFwType">Type of the STR dev fw.</param>
        public GatewayDeviceBuilder(string strDbPath,  string strDevFwType)
        {
            m_strDevFwType = strDevFwType ;
            m_strDbPath = strDbPath ;

            // The connections object is used only to reach its SNVTFile for the type builder; it
            // is not kept after the constructor.
            DBConnections oConnections = new DBConnections(strDbPath) ;
            m_oTypeBuilderEx = TypeBuilderEx.GetInstance(oConnections.SNVTFile) ;
            
        }

        /// <summary>
        /// Rebuilds a device entirely from XML. The root needs Protocol, Name and Address
        /// attributes and a GwPoints child. Each point needs Description, Name, ItemNum, Region and
        /// a GwAtts child. Each attribute needs ID, Snvt, SnvtList and a GwBinds child. Each
        /// binding needs BindType, ProtocolCommand, Mode and Reference. A missing required node or
        /// attribute ends in a null dereference rather than a skipped item.
        /// </summary>
        public GatewayDevice BuildGatewayDeviceFromFxBuilderXmlStream(XmlNode oXmlNodeRoot)
        {            
            GatewayPointCollection oGwPoints = new GatewayPointCollection() ;
            string strDevice ;
            // Starts at N2Open so any Protocol value other than the two matched below still yields
            // an N2Open device.
            DeviceTypes eDeviceType = DeviceTypes.N2Open ;
            switch ( oXmlNodeRoot.Attributes["Protocol"].Value )
            {
                case "N2Open":
                    eDeviceType = DeviceTypes.N2Open ;
                    break ;
                case "Sys91":
                    eDeviceType = DeviceTypes.Sys91 ;
                    break ;
            }

            // Key is optional; without it the device key is the empty string.
            strDevice = "" ;
            if (oXmlNodeRoot.Attributes["Key"] != null)
                strDevice = oXmlNodeRoot.Attributes["Key"].Value  ;

            GatewayDevice oGwDevice = new GatewayDevice (eDeviceType,
                strDevice,
                oXmlNodeRoot.Attributes["Name"].Value.ToString()) ;
            oGwDevice.Address = oXmlNodeRoot.Attributes["Address"].Value ;
            // DevSubType is assigned only when Type is present and non-empty; otherwise it keeps
            // whatever the GatewayDevice constructor set.
            if (oXmlNodeRoot.Attributes["Type"] != null)
            {
                if (oXmlNodeRoot.Attributes["Type"].Value != "")
                    oGwDevice.DevSubType = oXmlNodeRoot.Attributes["Type"].Value ;
            }

            XmlNode xmlNodePoints = oXmlNodeRoot.SelectSingleNode("GwPoints") ;
            foreach (XmlNode oXmlNodePoint in  xmlNodePoints.ChildNodes)
            {
                GatewayPoint oGwPoint = new GatewayPoint(
                    oGwDevice,
                    oXmlNodePoint.Attributes["Description"].Value,
                    oXmlNodePoint.Attributes["Name"].Value,
                    oXmlNodePoint.Attributes["ItemNum"].Value,
                    oXmlNodePoint.Attributes["Region"].Value) ;

                //------------------
                GatewayDeviceAttributeCollection oGwAttributes = new GatewayDeviceAttributeCollection() ;
                foreach (XmlNode oXmlNodeAttribute in oXmlNodePoint.SelectSingleNode("GwAtts").ChildNodes)
                {
                    GatewayDeviceAttribute oGwAttribute = new GatewayDeviceAttribute(
                        oGwPoint,
                        oXmlNodeAttribute.Attributes["Description"].Value,
                        oXmlNodeAttribute.Attributes["Name"].Value) ;

                    oGwAttribute.AttributeNumber = oXmlNodeAttribute.Attributes["ID"].Value ;
                    // Selected is optional: "1" gives true, any other value gives false, and
                    // absence leaves the constructor default.
                    if (oXmlNodeAttribute.Attributes["Selected"] != null)
                    {
                        oGwAttribute.Selected = (oXmlNodeAttribute.Attributes["Selected"].Value == "1")?true:false ;
                    }
                    oGwAttribute.SNVTType = oXmlNodeAttribute.Attributes["Snvt"].Value ;
                    oGwAttribute.SNVTCompatibleList = oXmlNodeAttribute.Attributes["SnvtList"].Value ;

                    // Queried only after name, number, SNVT type and compatible list are assigned,
                    // so a lookup that reads them sees the finished attribute.
                    oGwAttribute.IsCosReadingSupported = DBase.GetInstance().IsCosReadingSupported(oGwAttribute) ;
                    
                    //------------------
                    GwAttributeBindingCollection oBindings = new GwAttributeBindingCollection() ;
                    XmlNode xmlNodeBindings = oXmlNodeAttribute.SelectSingleNode("GwBinds") ;
                    foreach (XmlNode oXmlNodeBinding in xmlNodeBindings.ChildNodes)
                    {
                        // A binding counts as selected only when its Selected attribute is exactly
                        // "1"; absent or any other value leaves it unselected.
                        bool bSelected = false ;
                        if (oXmlNodeBinding.Attributes["Selected"] != null)
                        {
                            if (oXmlNodeBinding.Attributes["Selected"].Value == "1")
                            {
                                bSelected = true ;
                                // GwObjID is read from the enclosing attribute node, not the
                                // binding, and applied only for a selected binding with a value
                                // above zero; e.g. "12" sets 12, while "0" keeps the current ID.
                                // Each selected binding reapplies the same value, and non-numeric
                                // text makes Convert.ToInt32 throw.
                                if (oXmlNodeAttribute.Attributes["GwObjID"] != null)
                                {
                                    if (Convert.ToInt32(oXmlNodeAttribute.Attributes["GwObjID"].Value) > 0)
                                        oGwAttribute.GatewayObjectID = Convert.ToInt32(oXmlNodeAttribute.Attributes["GwObjID"].Value) ;
                                }
                            }
                        }
                        string strBindType = oXmlNodeBinding.Attributes["BindType"].Value ;
                        // The binding exposes BindTypeEnum for the BindType text passed here, and
                        // the command switch and mode choice below depend on it.
                        GwAttributeBinding oGwBinding = new GwAttributeBinding(
                            oGwAttribute,
                            strBindType,
                            bSelected,
                            m_strDbPath);

                        string strProtocolCommand = oXmlNodeBinding.Attributes["ProtocolCommand"].Value ;
                        // N2Cmd is the command chosen in the XML; the supported list built next is
                        // kept separately through SetSupportedN2Commands.
                        oGwBinding.N2Cmd = N2Commands.GetInstance().GetItem(strProtocolCommand) ;

                        List<N2Command> oSupportedN2Cmds = new List<N2Command>() ;
                        // Supported commands by bind type: Input on Sys91 gets only AllWrite;
                        // Input on N2 gets the database write commands that pass the firmware
                        // filter; Output gets Read; Attribute gets AllWrite. Any other bind type
                        // gets an empty list.
                        switch ( oGwBinding.BindTypeEnum )
                        {
                            case BindingTypes.Input:
                                if ( oGwDevice.DeviceTypeEnum == DeviceTypes.Sys91 )
                                {
                                    oSupportedN2Cmds.Add(N2Commands.GetInstance().GetItem(eProtocolCommand.AllWrite));
                                }
                                else
                                {
                                    List<N2CmdExtendedInfo> supportedN2Cmds = DBase.GetInstance().GetSupportedWriteCommands(oGwBinding);
                                    foreach (N2CmdExtendedInfo oN2CmdInfo in supportedN2Cmds)
                                    {
                                        if (oN2CmdInfo.IsDevFwSupported(m_strDevFwType))
                                        {
                                            oSupportedN2Cmds.Add(oN2CmdInfo.N2Cmd);
                                        }
                                    }
                                }

                                break ;
                            case BindingTypes.Output:
                                oSupportedN2Cmds.Add(N2Commands.GetInstance().GetItem(eProtocolCommand.Read)) ;
                                break ;
                            case BindingTypes.Attribute:
                                oSupportedN2Cmds.Add(N2Commands.GetInstance().GetItem(eProtocolCommand.AllWrite)) ;
                                break ;
                        }
                        oGwBinding.SetSupportedN2Commands(oSupportedN2Cmds) ;
                        // Mode is looked up as a read mode for Output bindings and as a write mode
                        // for Input and Attribute bindings.
                        string strMode = oXmlNodeBinding.Attributes["Mode"].Value ;
                        if (oGwBinding.BindTypeEnum == BindingTypes.Output)
                        {
                            oGwBinding.IOMode = ReadModes.GetInstance ().GetItem (strMode) ;
                        }
                        else
                        {
                            oGwBinding.IOMode = WriteModes.GetInstance().GetItem(strMode);
                        }

                        // Set default value for binding type attribute
                        if ((oGwBinding.BindTypeEnum == BindingTypes.Attribute)  &&
                            (oGwBinding.Selected == true))
                        {
                            IType oTypeIType = m_oTypeBuilderEx.Build(oGwAttribute.SNVTType) ;
                            oGwBinding.Value = oTypeIType.CreateValue(oXmlNodeBinding.Attributes["DefaultValue"].Value) ;
                        }

                        // Reference is copied verbatim here, whereas the template paths compose it
                        // as "mode-or-region,item,attribute".
                        oGwBinding.Reference = oXmlNodeBinding.Attributes["Reference"].Value ;

                        oBindings.Add(oGwBinding) ;
                    } // end of from readio xml bindingls
                    // Collections are attached only after they are fully filled, one level at a
                    // time: bindings to the attribute, attributes to the point, points to the
                    // device.
                    oGwAttribute.Bindings = oBindings ;

                    oGwAttributes.Add(oGwAttribute) ;
                }
                oGwPoint.Attributes = oGwAttributes ;
                oGwPoints.Add(oGwPoint) ;   
            }

            oGwDevice.Points = oGwPoints ;

            return oGwDevice ;
        }

        /// <summary>
        /// Builds a device by merging an APD XML node onto a database template. N2Open takes its
        /// points from XML but their attributes and bindings from DBase. Sys91 takes everything
        /// from the module template for its Type, and XML then only adjusts selections, modes,
        /// commands and values. Key, Name and Protocol are required. A Protocol other than N2Open
        /// or Sys91 returns null.
        /// </summary>
        public GatewayDevice BuildGatewayDeviceFromAPD(XmlNode oXmlNodeRoot)
        {
            GatewayDevice oGwDevice = null ;
            GatewayPointCollection oGwPoints = new GatewayPointCollection();
            DeviceTypes eDeviceType ;

            string strKey = oXmlNodeRoot.Attributes["Key"].Value;
            string strName = oXmlNodeRoot.Attributes["Name"].Value;

            switch (oXmlNodeRoot.Attributes["Protocol"].Value)
            {
                case "N2Open":
                    eDeviceType = DeviceTypes.N2Open ;
                    oGwDevice = new GatewayDevice(eDeviceType,
                        strKey,
                        strName);
                    // For N2Open, Address is required.
                    oGwDevice.Address = oXmlNodeRoot.Attributes["Address"].Value;

                    XmlNode xmlNodePoints = oXmlNodeRoot.SelectSingleNode("GwPoints") ;
                    foreach (XmlNode oXmlNodePoint in xmlNodePoints.ChildNodes)
                    {
                        //-----------------------
                        GatewayPoint oGwPoint = new GatewayPoint(
                            oGwDevice,
                            oXmlNodePoint.Attributes["Description"].Value,
                            oXmlNodePoint.Attributes["Name"].Value,
                            oXmlNodePoint.Attributes["ItemNum"].Value,
                            oXmlNodePoint.Attributes["Region"].Value);

                        // Passing false means no bindings are preselected from database defaults,
                        // so pUpdateN2Attributes alone decides which bindings are selected. The
                        // build must come first because the update only touches attributes that
                        // already exist.
                        pBuildN2Attributes(oGwPoint, false);
                        pUpdateN2Attributes(oGwPoint, oXmlNodePoint.SelectSingleNode("GwAtts"));

                        oGwPoints.Add(oGwPoint);
                    }

                    oGwDevice.Points = oGwPoints;
                    break ;
                case "Sys91":
                    eDeviceType = DeviceTypes.Sys91;
                    // Type is required for Sys91, since it picks the module and attribute
                    // templates.
                    string strType = oXmlNodeRoot.Attributes["Type"].Value;

                    oGwDevice = CreateSys91DeviceFromTemplate(strKey, 
                                                                    strName,
                                                                    strType);
                    oGwDevice.DevSubType = strType ;
                    // Unlike N2Open, Address is optional here.
                    if (oXmlNodeRoot.Attributes["Address"] != null)
                        oGwDevice.Address = oXmlNodeRoot.Attributes["Address"].Value;
                    // Runs after the template exists, because it walks the template's points and
                    // attributes and looks each one up in the XML.
                    pUpdateSys91GatewayDevice(oGwDevice, oXmlNodeRoot) ;
                    break ;
            }

            return oGwDevice;
        }

        /// <summary>
        /// Creates an N2Open device with one point per PRN point across all regions, each with its
        /// database attributes and default bindings selected.
        /// </summary>
        public GatewayDevice CreateN2DeviceFromTemplate(string strDeviceKey,
                                                        string strName, 
                                                        JALBERIO.Common.Network.N2.IPRNProfile oPRNProfile)
        {
            GatewayDevice oGwDevice ;

            GatewayPointCollection oGwPoints = new GatewayPointCollection();
            List<IPRNRegion> oPRNRegions = oPRNProfile.Regions;
            // A non-empty device name in the PRN header replaces the name passed in.
            if ( ( oPRNProfile.Header.DeviceName != null ) && ( oPRNProfile.Header.DeviceName != "" ) )
            {
                strName = oPRNProfile.Header.DeviceName ;
            }

            oGwDevice = new GatewayDevice(DeviceTypes.N2Open,
                                        strDeviceKey,
                                        strName ); // PRN file name

            //------------------
            // build points
            //------------------
            foreach (IPRNRegion oPRNRegion in oPRNRegions)
            {
                foreach (IPRNPoint oPRNPoint in oPRNRegion.Points)
                {
                    // PRN object numbers are one-based and item numbers zero-based: ObjectNumber 1
                    // becomes ItemNumber "0". The description joins region name and long name, and
                    // the region is the region index cast to int and written as text.
                    int nItemNumber = oPRNPoint.ObjectNumber - 1;
                    GatewayPoint oGwPoint = new GatewayPoint(
                         oGwDevice,
                         oPRNRegion.Name + " - " + oPRNPoint.LongName ,
                         oPRNPoint.ShortName,
                         nItemNumber.ToString(),
                         ((int)oPRNRegion.Index).ToString());
                    // Must be set before pBuildN2Attributes(…, true), which reads PrnDirection to
                    // decide which "PRN" default binding to select.
                    oGwPoint.PrnDirection = oPRNPoint.Direction;

                    pBuildN2Attributes(oGwPoint, true);

                    oGwPoints.Add(oGwPoint);
                }
            }

            oGwDevice.Points = oGwPoints;
            return oGwDevice;
        }

        /// <summary>
        /// Creates a Sys91 device with one point per module that DBase lists for the subtype. The
        /// module's BaseAddress becomes the point's ItemNumber, and the region is left empty.
        /// </summary>
        public GatewayDevice CreateSys91DeviceFromTemplate(string strDeviceKey,
                                                        string strDeviceName, 
                                                        string strSubType)
        {
            GatewayDevice oGwDevice;
            XmlDocument oXmlModules = new XmlDocument();
            GatewayPointCollection oGwPoints = new GatewayPointCollection();

            oGwDevice = new GatewayDevice(DeviceTypes.Sys91,
                                        strDeviceKey,
                                        strDeviceName); 

            foreach (XmlNode oXmlNodeModule in DBase.GetInstance().GetSys91Modules(strSubType))
            {
                GatewayPoint oGwPoint = new GatewayPoint(
                                            oGwDevice,
                                            oXmlNodeModule.Attributes["Description"].Value, 
                                            oXmlNodeModule.Attributes["ShortName"].Value, 
                                            oXmlNodeModule.Attributes["BaseAddress"].Value,
                                            ""); // Sys91 IO Modules do not have a "Region" address?

                // The subtype and the point's ItemNumber (the BaseAddress) together select the
                // attribute templates.
                pBuildSys91Attributes(oGwPoint, strSubType);
                oGwPoints.Add(oGwPoint) ;
            }

            oGwDevice.Points = oGwPoints;
            return oGwDevice;
        }

        /// <summary>
        /// Builds a Sys91 point's attributes and their bindings from the database templates for the
        /// subtype and item number, then selects bindings named in the database defaults.
        /// </summary>
        private void pBuildSys91Attributes(GatewayPoint oGwPoint, string strSubType)
        {
            string strPointName = oGwPoint.ShortName;
            string strItemNumber = oGwPoint.ItemNumber;

            DBase oDBase = DBase.GetInstance();

            List<GatewayDeviceAttribute> oGwAttributesList = new List<GatewayDeviceAttribute>() ;

            XmlNodeList  oXmlNodeListAttributes = oDBase.GetSys91Attributes(strSubType, strItemNumber) ;

            foreach (XmlNode oXmlNodeAttribute in oXmlNodeListAttributes )
            {
                //-------------------
                // build attribute
                //-------------------
                string strAttributeName = strPointName + "_" + oXmlNodeAttribute.Attributes["ShortName"].Value;
                string strAttributeDescription = oXmlNodeAttribute.Attributes["Description"].Value;

                GatewayDeviceAttribute oGwAttribute = new GatewayDeviceAttribute(
                    oGwPoint,
                    strAttributeDescription,
                    strAttributeName);

                // The Offset from the template serves as the attribute number, and it is also the
                // ID that pFindSys91AttributeNode later matches.
                oGwAttribute.AttributeNumber = oXmlNodeAttribute.Attributes["Offset"].Value;

                // Here the mere presence of Selected marks the attribute selected; its value is
                // not read.
                if (oXmlNodeAttribute.Attributes["Selected"] != null)
                {
                    oGwAttribute.Selected = true;
                }

                // BitNumber is optional and parsed as a 16-bit integer; non-numeric text makes
                // Convert.ToInt16 throw.
                if ( oXmlNodeAttribute.Attributes["BitNumber"] != null )
                {
                    oGwAttribute.BitSet = Convert.ToInt16(oXmlNodeAttribute.Attributes["BitNumber"].Value);
                }

                string strMappingName = oXmlNodeAttribute.Attributes["MappingID"].Value;
                string strBindingID = oXmlNodeAttribute.Attributes["BindingID"].Value;
                // Both the compatible list and the SNVT type are resolved from the MappingID
                // rather than read from the node.
                oGwAttribute.SNVTCompatibleList = oDBase.GetSNVTCompatibleList(strMappingName);
                oGwAttribute.SNVTType = oDBase.GetSNVTType(strMappingName);
                oGwAttributesList.Add(oGwAttribute);

                // ItemType R gives "1", while W and DW give "2". For ItemType W, item "8" and
                // offset "3", the reference is "2,8,3". Any other ItemType leaves the mode empty,
                // giving ",8,3".
                string strWriteMode = "";
                switch (oXmlNodeAttribute.Attributes["ItemType"].Value)
                {
                    case "R":
                        strWriteMode = "1";
                        break;
                    case "W":
                    case "DW":
                        strWriteMode = "2";
                        break;
                }

                string strReference = strWriteMode + "," + strItemNumber + "," + oGwAttribute.AttributeNumber;

                //-------------------
                // build bindings
                //-------------------
                pBuildSys91AttributeBindings(oGwAttribute, strBindingID, strReference);
                GwAttributeBinding oGwBindingIN = oGwAttribute.Bindings.GetItem(BindingTypes.Input);
                if ( oGwBindingIN != null )
                {
                    oGwBindingIN.N2Cmd = N2Commands.GetInstance().GetItem(eProtocolCommand.AllWrite);
                }

                // Default binding names select the matching binding when the attribute has one.
                // Names other than IN, OUT and ATT, and types the attribute lacks, are ignored.
                foreach (string strBindingName in DBase.GetInstance().GetDefaultBindings(strBindingID))
                {
                    switch ( strBindingName )
                    {
                        // hardwired
                        case "IN":
                            if (oGwAttribute.Bindings.GetItem(BindingTypes.Input) != null)
                            {
                                oGwAttribute.Bindings.GetItem(BindingTypes.Input).Selected = true;
                            }
                            break;
                        // hardwired
                        case "OUT":
                            if (oGwAttribute.Bindings.GetItem(BindingTypes.Output) !=  null)
                            {
                                oGwAttribute.Bindings.GetItem(BindingTypes.Output).Selected = true;
                            }
                            break;
                        // hardwired
                        case "ATT":
                            if (oGwAttribute.Bindings.GetItem(BindingTypes.Attribute) != null)
                            {
                                oGwAttribute.Bindings.GetItem(BindingTypes.Attribute).Selected = true;
                            }
                            break;
                    }
                }
            }

            // The attribute list is wrapped in a collection only after every attribute and its
            // bindings are built.
            oGwPoint.Attributes = new GatewayDeviceAttributeCollection(oGwAttributesList) ;
        }

        /// <summary>
        /// Builds an N2 point's attributes from the database templates for its region, skipping
        /// disabled ones. With bBuildingFromPRN true it also selects default bindings; with false
        /// every binding stays unselected for a later update to set.
        /// </summary>
        private void pBuildN2Attributes(GatewayPoint oGwPoint, bool bBuildingFromPRN)
        {
            List<GatewayDeviceAttribute> oGwAttributesList = new List<GatewayDeviceAttribute>() ;
            string strItemNumber = oGwPoint.ItemNumber;
            string strRegion = oGwPoint.Region;

            DBase oDBase = DBase.GetInstance();

            foreach (XmlNode oXmlNodeAttribute in oDBase.GetN2Attributes(strRegion))
            {
                //-------------------
                // build attribute
                //-------------------
                string strAttributeName = oGwPoint.ShortName + "_" + oXmlNodeAttribute.Attributes["ShortName"].Value;
                string strAttributeDescription = oXmlNodeAttribute.Attributes["Description"].Value;

                GatewayDeviceAttribute oGwAttribute = new GatewayDeviceAttribute(
                    oGwPoint,
                    strAttributeDescription,
                    strAttributeName);

                // AttributeNumber must be assigned before IsAttributeDisabled, which receives the
                // attribute object. A disabled attribute is dropped before any mapping lookup or
                // binding is built.
                oGwAttribute.AttributeNumber = oXmlNodeAttribute.Attributes["ID"].Value;

                if (DBase.GetInstance().IsAttributeDisabled(oGwAttribute))
                {
                    continue;
                }

                string strMappingName = oXmlNodeAttribute.Attributes["MappingID"].Value;
                string strBindingID = oXmlNodeAttribute.Attributes["BindingID"].Value;

                oGwAttribute.SNVTCompatibleList = oDBase.GetSNVTCompatibleList(strMappingName);
                oGwAttribute.SNVTType = oDBase.GetSNVTType(strMappingName);

                oGwAttribute.IsCosReadingSupported = DBase.GetInstance().IsCosReadingSupported(oGwAttribute) ;

                oGwAttributesList.Add(oGwAttribute);

                // The reference is region, item number and attribute ID joined by commas; e.g.
                // region "1", item "0" and ID "2" give "1,0,2".
                string strReference = strRegion + "," + strItemNumber + "," + oGwAttribute.AttributeNumber;

                //-------------------
                // build bindings
                //-------------------
                pBuildN2AttributeBindings(oGwAttribute, strBindingID, strReference);

                // does not change any existing settings so that it can be called anytime during construction of the GW device
                if ( bBuildingFromPRN )
                {
                    // A "PRN" default selects the Input or Output binding according to the point's
                    // PRN direction; any other direction selects nothing. IN, OUT and ATT select
                    // their bind type when the attribute has it.
                    foreach (string strBindingName in DBase.GetInstance().GetDefaultBindings(strBindingID))
                    {
                        if (strBindingName == "PRN")
                        {
                            switch (oGwPoint.PrnDirection)
                            {
                                case eDirection.Input:
                                    if (oGwAttribute.Bindings.GetItem(BindingTypes.Input) != null)
                                    {
                                        oGwAttribute.Bindings.GetItem(BindingTypes.Input).Selected = true;
                                    }
                                    break;
                                case eDirection.Output:
                                    if (oGwAttribute.Bindings.GetItem(BindingTypes.Output) != null)
                                    {
                                        oGwAttribute.Bindings.GetItem(BindingTypes.Output).Selected = true;
                                    }
                                    break;
                            }

                        }
                        else
                        {
                            switch ( strBindingName )
                            {
                                case "IN":
                                    if (oGwAttribute.Bindings.GetItem(BindingTypes.Input) != null)
                                    {
                                        oGwAttribute.Bindings.GetItem(BindingTypes.Input).Selected = true;
                                    }
                                    break;
                                case "OUT":
                                    if (oGwAttribute.Bindings.GetItem(BindingTypes.Output) != null)
                                    {
                                        oGwAttribute.Bindings.GetItem(BindingTypes.Output).Selected = true;
                                    }
                                    break;
                                case "ATT":
                                    if (oGwAttribute.Bindings.GetItem(BindingTypes.Attribute) != null)
                                    {
                                        oGwAttribute.Bindings.GetItem(BindingTypes.Attribute).Selected = true;
                                    }
                                    break;
                            }
                        }
                    }
                }
            }

            oGwPoint.Attributes = new GatewayDeviceAttributeCollection(oGwAttributesList);
        }

        /// <summary>
        /// Overlays XML settings onto a Sys91 template. Each template point is matched by ItemNum,
        /// and a point with no match is left as built. Every attribute of a matched point is first
        /// deselected, then reselected only when a matching XML attribute has Selected "1". When
        /// the XML attribute has GwBinds, each binding's selection is replaced by whether the XML
        /// holds a node of its bind type. Without GwBinds, the template's default binding
        /// selections stay.
        /// </summary>
        private void pUpdateSys91GatewayDevice(GatewayDevice oGatewayDevice, XmlNode oXmlNodeGwDevice)
        {
            // GwPoints is required; a missing node makes the XPath call below dereference null.
            XmlNode oXmlNodePoints = oXmlNodeGwDevice.SelectSingleNode("GwPoints");
            foreach (GatewayPoint oGwPoint in oGatewayDevice.Points)
            {
                // Matches the trimmed ItemNumber exactly against the ItemNum attribute and takes
                // the first matching GwPoint.
                XmlNode oXmlGwPoint = oXmlNodePoints.SelectSingleNode("GwPoint[@ItemNum=\"" +
                            oGwPoint.ItemNumber.ToString().Trim() + "\"]");
                if (oXmlGwPoint == null)
                {
                    // indicates that this point may not be present (physically) any longer.
                    continue;
                }

                foreach (GatewayDeviceAttribute oGwAttribute in oGwPoint.Attributes)
                {
                    XmlNode oXmlGwAttribute = pFindSys91AttributeNode(oGwAttribute, oXmlGwPoint);
                    // Deselecting first means an attribute absent from the XML ends up unselected,
                    // even if the template selected it.
                    oGwAttribute.Selected = false;

                    if (oXmlGwAttribute != null)
                    {
                        if (oXmlGwAttribute.Attributes["Selected"] != null)
                        {
                            oGwAttribute.Selected = (oXmlGwAttribute.Attributes["Selected"].Value == "1");
                        }
                    }

                    if (oXmlGwAttribute == null)
                    { }
                    else
                    {
                        XmlNode oXmlGwBindings = oXmlGwAttribute.SelectSingleNode("GwBinds");
                        // Moves on to the next attribute, leaving this attribute's bindings with
                        // their template selections.
                        if (oXmlGwBindings == null)
                            continue;

                        foreach (GwAttributeBinding oGwAttbBinding in oGwAttribute.Bindings)
                        {
                            XmlNode oXmlGwBinding = pFindSys91BindingXmlNode(oGwAttbBinding, oXmlGwBindings);
                            // Selection is replaced on every binding here, so a template default
                            // binding not listed in the XML becomes unselected.
                            oGwAttbBinding.Selected = (oXmlGwBinding != null);

                            if (oXmlGwBinding != null)
                            {
                                string strMode = oXmlGwBinding.Attributes["Mode"].Value;
                                if (oGwAttbBinding.BindTypeEnum == BindingTypes.Output)
                                    oGwAttbBinding.IOMode = ReadModes.GetInstance().GetItem(strMode);
                                else
                                    oGwAttbBinding.IOMode = WriteModes.GetInstance().GetItem(strMode);

                                string strProtocolCommand = oXmlGwBinding.Attributes["ProtocolCommand"].Value;
                                oGwAttbBinding.N2Cmd = N2Commands.GetInstance().GetItem(strProtocolCommand);

                                // Unlike the XML-stream path, every matched Attribute binding gets
                                // a value, so DefaultValue is required on its node.
                                if (oGwAttbBinding.BindTypeEnum == BindingTypes.Attribute)
                                {
                                    IType oTypeIType = m_oTypeBuilderEx.Build(oGwAttribute.SNVTType) ;
                                    oGwAttbBinding.Value = oTypeIType.CreateValue(oXmlGwBinding.Attributes["DefaultValue"].Value);
                                }
                            }
                        }
                    }
                } //   each attribute         
            } //   each point
        }

        /// <summary>
        /// Returns the first GwAtts child whose ID equals the attribute number and whose Name
        /// equals the attribute's ShortName, or null when GwAtts is missing or nothing matches.
        /// Every child must carry ID and Name.
        /// </summary>
        private XmlNode pFindSys91AttributeNode(GatewayDeviceAttribute oGwAttribute, XmlNode oXmlGwPoint)
        {
            XmlNode oXmlGwAttributes = oXmlGwPoint.SelectSingleNode("GwAtts");
            if (oXmlGwAttributes == null)
                return null;

            foreach (XmlNode oChild in oXmlGwAttributes.ChildNodes)
            {
                string strOffset = oChild.Attributes["ID"].Value;
                string strName = oChild.Attributes["Name"].Value;

                if (oGwAttribute.AttributeNumber == strOffset)
                    if (oGwAttribute.ShortName == strName)
                    {
                        return oChild;
                    }
            }
            return null;
        }

        /// <summary>
        /// Returns the first child whose BindType text equals the binding's BindTypeID, or null
        /// when none does.
        /// </summary>
        private XmlNode pFindSys91BindingXmlNode(GwAttributeBinding oGwAttributeBinding, XmlNode oXmlNodeBindings)
        {
            foreach (XmlNode oChild in oXmlNodeBindings.ChildNodes)
            {
                if (oGwAttributeBinding.BindTypeID == oChild.Attributes["BindType"].Value)
                {
                    return oChild;
                }
            }
            return null;
        }

        /// <summary>
        /// Applies XML settings to an N2 point's existing attributes, matched by ID. A matched
        /// attribute takes the XML Name through Update and is selected only for Selected "1". Each
        /// binding whose BindTypeID appears in GwBinds gets its mode, command and selection, plus a
        /// default value for Attribute bindings. Unmatched attributes and bindings keep their
        /// current state. When several XML nodes share an ID, each applies in turn and the last
        /// wins. The caller's node must not be null, because it is enumerated directly.
        /// </summary>
        private void pUpdateN2Attributes(GatewayPoint oGwPoint, XmlNode oXmlNodeAttributes)
        {
            foreach (GatewayDeviceAttribute oGwAttribute in oGwPoint.Attributes)
            {
                foreach (XmlNode oXmlNodeAttribute in oXmlNodeAttributes)
                {
                    if (oGwAttribute.AttributeNumber == oXmlNodeAttribute.Attributes["ID"].Value)
                    {
                        oGwAttribute.Update(oXmlNodeAttribute.Attributes["Name"].Value);
                        if (oXmlNodeAttribute.Attributes["Selected"] != null && oXmlNodeAttribute.Attributes["Selected"].Value == "1")
                        {
                            oGwAttribute.Selected = true;
                        }
                        else
                        {
                            oGwAttribute.Selected = false;
                        }
                        XmlNode oXmlNodeBindings = oXmlNodeAttribute.SelectSingleNode("GwBinds");
                        foreach (GwAttributeBinding oGwAttributeBinding in oGwAttribute.Bindings)
                        {
                            // Without GwBinds, every binding of the attribute is skipped, but the
                            // attribute's name and selection above still apply.
                            if (oXmlNodeBindings == null)
                                continue;

                            foreach (XmlNode oXmlNodeBinding in oXmlNodeBindings.ChildNodes)
                            {
                                if (oGwAttributeBinding.BindTypeID == oXmlNodeBinding.Attributes["BindType"].Value)
                                {
                                    string strMode = oXmlNodeBinding.Attributes["Mode"].Value;
                                    if (oGwAttributeBinding.BindTypeEnum == BindingTypes.Output)
                                        oGwAttributeBinding.IOMode = ReadModes.GetInstance().GetItem(strMode);
                                    else
                                        oGwAttributeBinding.IOMode = WriteModes.GetInstance().GetItem(strMode);

                                    string strProtocolCommand = oXmlNodeBinding.Attributes["ProtocolCommand"].Value;
                                    oGwAttributeBinding.N2Cmd = N2Commands.GetInstance().GetItem(strProtocolCommand);

                                    // Selection is only ever set to true here, never cleared, so a
                                    // binding absent from the XML keeps its earlier state.
                                    oGwAttributeBinding.Selected = true;

                                    // Set default value for binding type attribute
                                    if ((oGwAttributeBinding.BindTypeEnum == BindingTypes.Attribute) &&
                                        (oGwAttributeBinding.Selected == true))
                                    {
                                        IType oTypeIType = m_oTypeBuilderEx.Build(oGwAttribute.SNVTType) ;
                                        oGwAttributeBinding.Value = oTypeIType.CreateValue(oXmlNodeBinding.Attributes["DefaultValue"].Value);
                                    }
                                }

                            }
                        }

                    }
                }
            }
        }

        /// <summary>
        /// Creates one unselected binding for each database binding definition of the ID, all
        /// sharing the same reference, with a fixed supported-command list per bind type. N2Cmd is
        /// left unset for the caller to assign.
        /// </summary>
        private void pBuildSys91AttributeBindings(GatewayDeviceAttribute oGwAttibute, string strBindingID, string strReference)
        {
            GwAttributeBindingCollection oBindings = new GwAttributeBindingCollection();

            foreach (XmlNode oXmlNodeBinding in DBase.GetInstance().GetBindings(strBindingID))
            {
                List<N2Command> oSupportedN2Cmds = new List<N2Command>();


                GwAttributeBinding oGwBinding = new GwAttributeBinding(oGwAttibute,
                    oXmlNodeBinding.Attributes["ID"].Value, false, m_strDbPath );
                oGwBinding.Reference = strReference;

                switch (oGwBinding.BindTypeEnum)
                {
                    case BindingTypes.Input:
                        oSupportedN2Cmds.Add(N2Commands.GetInstance().GetItem(eProtocolCommand.AllWrite));
                        break;
                    case BindingTypes.Output:
                        oSupportedN2Cmds.Add(N2Commands.GetInstance().GetItem(eProtocolCommand.Read));
                        break;
                    case BindingTypes.Attribute:
                        oSupportedN2Cmds.Add(N2Commands.GetInstance().GetItem(eProtocolCommand.AllWrite));
                        break;
                }
                oGwBinding.SetSupportedN2Commands (oSupportedN2Cmds) ;

                oBindings.Add(oGwBinding);
            }

            oGwAttibute.Bindings = oBindings;
        }

        /// <summary>
        /// Creates an attribute's N2 bindings from the database definitions, filtered by firmware.
        /// Input and Output bindings are always created. An Attribute binding is kept only when a
        /// firmware-supported command is AllWrite or WriteDefault. Other bind types are never
        /// added.
        /// </summary>
        private void pBuildN2AttributeBindings(GatewayDeviceAttribute oGwAttribute, string strBindingID, string strReference)
        {
            // Reassigned before each use within the Input and Attribute cases, so a previous
            // iteration's list is never read.
            List<N2CmdExtendedInfo> supportedN2Cmds = null ;

            GwAttributeBindingCollection oBindings = new GwAttributeBindingCollection();

            XmlNodeList oXmlNodes = DBase.GetInstance().GetBindings(strBindingID);
            foreach (XmlNode oXmlNodeBinding in oXmlNodes)
            {
                bool bCreateBinding = false ;
                List<N2Command> oSupportedN2Cmds = new List<N2Command>();

                GwAttributeBinding oGwBinding = new GwAttributeBinding(oGwAttribute,
                    oXmlNodeBinding.Attributes["ID"].Value, false, m_strDbPath);
                oGwBinding.Reference = strReference;

                switch (oGwBinding.BindTypeEnum)
                {
                    case BindingTypes.Input:
                        bCreateBinding = true ;

                        // The first supported command fills an unset N2Cmd, and any command marked
                        // IsDefault overrides it. For supported commands A, B (default) and C,
                        // N2Cmd ends as B; with no default, it ends as A.
                        supportedN2Cmds = DBase.GetInstance().GetSupportedWriteCommands(oGwBinding);
                        foreach (N2CmdExtendedInfo oN2CmdInfo in supportedN2Cmds)
                        {
                            if ( oN2CmdInfo.IsDevFwSupported(m_strDevFwType) )
                            {
                                if (oGwBinding.N2Cmd == null)
                                    oGwBinding.N2Cmd = oN2CmdInfo.N2Cmd;

                                oSupportedN2Cmds.Add(oN2CmdInfo.N2Cmd);

                                if ( oN2CmdInfo.IsDefault )
                                    oGwBinding.N2Cmd = oN2CmdInfo.N2Cmd;
                            }
                        }
                        // Debug.Assert fires only in builds with DEBUG defined; elsewhere an Input
                        // binding may continue with N2Cmd unset.
                        Debug.Assert(oGwBinding.N2Cmd != null, "GatewayDeviceBuilder.pBuildN2AttributeBindings() - Cannot find default Write Command");
                        break;
                    case BindingTypes.Output:
                        bCreateBinding = true ;

                        oSupportedN2Cmds.Add(N2Commands.GetInstance().GetItem(eProtocolCommand.Read));
                        break;
                    case BindingTypes.Attribute:
                        supportedN2Cmds = DBase.GetInstance().GetSupportedWriteCommands(oGwBinding) ;
                        foreach (N2CmdExtendedInfo oN2CmdInfo in supportedN2Cmds)
                        {
                            if ( oN2CmdInfo.IsDevFwSupported(m_strDevFwType) )
                            {
                                oSupportedN2Cmds.Add(oN2CmdInfo.N2Cmd) ;
                                // AllWrite only qualifies the binding, while WriteDefault both
                                // qualifies it and becomes its N2Cmd. If neither passes the
                                // firmware filter, the binding is dropped even though its
                                // supported list was filled.
                                if ( oN2CmdInfo.N2Cmd.ID == (int)eProtocolCommand.AllWrite )
                                {
                                    bCreateBinding = true ;
                                }

                                if ( oN2CmdInfo.N2Cmd.ID == (int)eProtocolCommand.WriteDefault )
                                {
                                    oGwBinding.N2Cmd = oN2CmdInfo.N2Cmd;
                                    bCreateBinding = true ;
                                }
                            }
                        }
                        break;
                }
                // The supported list is set even on a binding that is then dropped, because the
                // check for dropping comes after this call.
                oGwBinding.SetSupportedN2Commands(oSupportedN2Cmds);

                if ( bCreateBinding )
                {
                    oBindings.Add(oGwBinding);
                }
            }
            oGwAttribute.Bindings = oBindings;
        }
    }
}
