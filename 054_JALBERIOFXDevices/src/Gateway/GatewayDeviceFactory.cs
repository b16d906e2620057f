/*
 * Builds gateway devices, their points, attributes and bindings from DBase tables and from a PRN
 * profile, and later reapplies saved selections from XML. Construction runs top down: a device is
 * created first, each point is given the device, then pBuildN2Attributes or pBuildSys91Attributes
 * creates attributes, and each attribute gets bindings from pBuildN2AttributeBindings or
 * pBuildSys91AttributeBindings. The N2 binding builder reads the master device class through point
 * and device, so a point must already hold its device. The Update methods walk objects built here
 * and copy Selected flags, modes, commands and default values from saved XML nodes.
 */
using System;
using System.Xml;
using JALBERIO.Common.Devices.Gateway;
using JALBERIO.Common.Network.N2;
using JALBERIO.Common.Types;
using JALBERIO.Utilities.DesignByContract;
using JALBERIO.Common.Items;
using JALBERIO.FX.Common;
using System.Collections.Generic;
using JALBERIO.Utilities.Converters;

namespace JALBERIO.FX.Devices.Gateway
{
    class GatewayDeviceFactory
    {
        internal GatewayDeviceFactory()
        { }

        /// <summary>
        /// Builds a single N2 point with its attributes but selects no default bindings; the
        /// point's direction is still Undefined here.
        /// </summary>
        internal IGatewayDevPoint CreateGatewayPoint(IGatewayDevice oGwDevice, string strShortName, string strDex, string strItemNumber, string strRegion)
        {
            GatewayDevPoint oPoint = new GatewayDevPoint(oGwDevice, strShortName, strDex, strItemNumber, strRegion);

            pBuildN2Attributes(oPoint, false);
            return oPoint;
        }

        /// <summary>
        /// Creates one N2 device from a PRN file, where every point in every region becomes a
        /// GatewayDevPoint with attributes and default bindings. The device key is a new GUID on
        /// each call, so two calls with the same file yield different keys.
        /// </summary>
        internal IGatewayDevice CreateN2GatewayDeviceFromPRN(string strPRNFile, string strMasterDeviceID, string strMasterDeviceFwVer)
        {
            // Resolved before any point is built because the IN and ATT binding builders filter
            // write commands by this class.
            string strMasterDeviceClass = DBase.GetInstance().GetMasterDeviceClass(strMasterDeviceID, strMasterDeviceFwVer);
            string strInstanceDeviceName = null;

            string strDeviceKey = System.Guid.NewGuid().ToString();

            IN2Factory oN2Factory = FactoryRepository.GetFactory<IN2Factory>();

            GatewayDevice oGwDevice;
            IList<IGatewayDevPoint> oGwPointList = new List<IGatewayDevPoint>();

            IPRNParser oPRNParser = oN2Factory.CreatePRNParser(strPRNFile);
            IPRNProfile oPRNProfile = oPRNParser.GetPRNProfile();
            List<IPRNRegion> oRegionList = oPRNProfile.Regions;

            // An empty or missing header name leaves the device name null.
            if (!string.IsNullOrEmpty(oPRNProfile.Header.DeviceName))
            {
                strInstanceDeviceName = oPRNProfile.Header.DeviceName;
            }
            oGwDevice = new GatewayDevice(eGwDeviceType.NoDevice, "", strDeviceKey, strInstanceDeviceName, strMasterDeviceClass);

            foreach (IPRNRegion oRegion in oRegionList)
            {
                foreach (IPRNPoint oPRNPoint in oRegion.Points)
                {
                    // The item number is the object number less one; for example, object 5 gives
                    // item "4".
                    int nItem = oPRNPoint.ObjectNumber - 1;

                    // The description joins region name and long name, e.g. region "R1" and "Temp"
                    // give "R1 - Temp"; the region index becomes the region string that DBase uses
                    // to find attribute rows.
                    IGatewayDevPoint oGwPoint = new GatewayDevPoint(oGwDevice, oPRNPoint.ShortName, oRegion.Name + " - " + oPRNPoint.LongName, nItem.ToString(), ((int)oRegion.Index).ToString());

                    // Direction must be set before attributes are built, because a PRN default
                    // binding selects IN or OUT according to it.
                    oGwPoint.Direction = oPRNPoint.Direction;
                    pBuildN2Attributes(oGwPoint, true);
                    oGwPointList.Add(oGwPoint);
                }
            }
            // Points are attached only after all are built; during building each point reaches the
            // device through its own reference.
            oGwDevice.Points = oGwPointList;
            return oGwDevice;
        }

        /// <summary>
        /// Creates a Sys91 device from the module rows DBase returns for the subtype, one point per
        /// module row.
        /// </summary>
        internal IGatewayDevice CreateSys91DeviceFromTemplate(string strSubType, string strDeviceKey, string strDeviceName)
        {
            GatewayDevice oGwDevice;
            IList<IGatewayDevPoint> oGwPointList = new List<IGatewayDevPoint>();

            oGwDevice = new GatewayDevice(eGwDeviceType.Sys91, strSubType, strDeviceKey, strDeviceName);
            foreach (XmlNode oXmlNodeModule in DBase.GetInstance().GetSys91Modules(strSubType))
            {
                // The BaseAddress attribute becomes the point's item number and the region is
                // empty; a missing ShortName, Description or BaseAddress attribute makes the
                // indexer return null and the Value access throw.
                GatewayDevPoint oGwPoint = new GatewayDevPoint(oGwDevice, oXmlNodeModule.Attributes["ShortName"].Value, oXmlNodeModule.Attributes["Description"].Value, oXmlNodeModule.Attributes["BaseAddress"].Value, "");

                pBuildSys91Attributes(oGwPoint, strSubType);
                oGwPointList.Add(oGwPoint);
            }

            oGwDevice.Points = oGwPointList;
            return oGwDevice;
        }

        /// <summary>
        /// Reapplies saved selections to a Sys91 device built by this factory. Points are matched
        /// by ItemNum, attributes by both ID and Name, bindings by BindType; unmatched points and
        /// attributes keep their current state. The foreach casts need the concrete types this
        /// factory creates.
        /// </summary>
        internal void UpdateSys91GatewayDevice(IGatewayDevice oGatewayDevice, XmlNode oXmlNodeGwDevice)
        {
            XmlNode oXmlNodeGwPoints = oXmlNodeGwDevice.SelectSingleNode("GwPoints");

            foreach (GatewayDevPoint oGwPoint in oGatewayDevice.Points)
            {
                // Builds an XPath such as GwPoint[@ItemNum="100"] from the trimmed item number;
                // only the first matching node is used.
                XmlNode oXmlGwPoint = oXmlNodeGwPoints.SelectSingleNode("GwPoint[@ItemNum=\"" + oGwPoint.ItemNumber.ToString().Trim() + "\"]");

                if (oXmlGwPoint != null)
                {
                    foreach (GatewayDeviceAttribute oGwAttibute in oGwPoint.Attributes)
                    {
                        XmlNode oXmlGwAttribute = pFindSys91AttributeNode(oGwAttibute, oXmlGwPoint);

                        if (oXmlGwAttribute != null)
                        {
                            // A missing Selected attribute clears the selection instead of keeping
                            // the value set at build time.
                            if (oXmlGwAttribute.Attributes["Selected"] != null)
                            {
                                oGwAttibute.Selected = BaseConverter.NumericStringToBool(oXmlGwAttribute.Attributes["Selected"].Value);
                            }
                            else
                            {
                                oGwAttibute.Selected = false;
                            }
                            XmlNode oXmlNodeBindings = oXmlGwAttribute.SelectSingleNode("GwBinds");

                            // Without a GwBinds node the bindings keep whatever selection they
                            // already had.
                            if (oXmlNodeBindings != null)
                            {
                                foreach (GatewayDevAttributeBinding oGwAttributeBinding in oGwAttibute.Bindings)
                                {
                                    XmlNode oBindingNode = pFindSys91BindingXmlNode(oGwAttributeBinding, oXmlNodeBindings);

                                    // Each binding is selected exactly when a GwBind with its type
                                    // is present, so absent entries clear earlier selections.
                                    oGwAttributeBinding.Selected = !(oBindingNode == null);
                                    if (oBindingNode != null)
                                    {
                                        String strIOMode = oBindingNode.Attributes["Mode"].Value;

                                        // OUT bindings take their mode from ReadModes and every
                                        // other type from WriteModes, both keyed by the saved Mode
                                        // text.
                                        if (oGwAttributeBinding.BindingType == eBindingType.OUT)
                                        {
                                            oGwAttributeBinding.IOMode = ReadModes.Instance[strIOMode];
                                        }
                                        else
                                        {
                                            oGwAttributeBinding.IOMode = WriteModes.Instance[strIOMode];
                                        }

                                        String strProtocolCommand = oBindingNode.Attributes["ProtocolCommand"].Value;
                                        oGwAttributeBinding.N2Cmd = N2Commands.Instance[strProtocolCommand];

                                        // Only ATT bindings carry a value, parsed from
                                        // DefaultValue through the type built from the attribute's
                                        // SNVTType.
                                        if (oGwAttributeBinding.BindingType == eBindingType.ATT)
                                        {
                                            IType oType = TypeBuilder.GetInstance().Build(oGwAttibute.SNVTType);
                                            oGwAttributeBinding.Value = oType.CreateValue(oBindingNode.Attributes["DefaultValue"].Value);
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Copies saved state onto the attributes of one N2 point. Each attribute is compared by
        /// AttributeNumber with every child of the XML node, so a repeated ID is applied again and
        /// the last matching node wins.
        /// </summary>
        internal void UpdateN2Attributes(IGatewayDevPoint oGwPoint, XmlNode oXmlNodeAttributes)
        {
            foreach (GatewayDeviceAttribute oGwAttibute in oGwPoint.Attributes) //updated attributes
            {
                foreach (XmlNode oXmlGwAttribute in oXmlNodeAttributes)
                {
                    if (oGwAttibute.AttributeNumber == oXmlGwAttribute.Attributes["ID"].Value)
                    {
                        if (oXmlGwAttribute.Attributes["Selected"] != null)
                        {
                            oGwAttibute.Selected = BaseConverter.NumericStringToBool(oXmlGwAttribute.Attributes["Selected"].Value);
                        }
                        else
                        {
                            oGwAttibute.Selected = false;
                        }
                        // The saved Name replaces the short name built from the tables.
                        oGwAttibute.ShortName = oXmlGwAttribute.Attributes["Name"].Value;

                        XmlNode oXmlNodeBindings = oXmlGwAttribute.SelectSingleNode("GwBinds");
                        // Unlike the Sys91 update, bindings with no matching GwBind keep their
                        // current Selected value, while matched ones are set selected.
                        foreach (GatewayDevAttributeBinding oGwAttributeBinding in oGwAttibute.Bindings) //updated bindings
                        {
                            if (oXmlNodeBindings != null)
                            {
                                foreach (XmlNode oXmlGwBinding in oXmlNodeBindings.ChildNodes)
                                {
                                    // BindType text is compared with the enum name, e.g. "OUT" for
                                    // eBindingType.OUT.
                                    if (oGwAttributeBinding.BindingType.ToString() == oXmlGwBinding.Attributes["BindType"].Value)
                                    {
                                        String strIOMode = oXmlGwBinding.Attributes["Mode"].Value;

                                        if (oGwAttributeBinding.BindingType == eBindingType.OUT)
                                        {
                                            oGwAttributeBinding.IOMode = ReadModes.Instance[strIOMode];
                                        }
                                        else
                                        {
                                            oGwAttributeBinding.IOMode = WriteModes.Instance[strIOMode];
                                        }
                                        String strProtocolCommand = oXmlGwBinding.Attributes["ProtocolCommand"].Value;
                                        oGwAttributeBinding.N2Cmd = N2Commands.Instance[strProtocolCommand];

                                        oGwAttributeBinding.Selected = true;

                                        if (oGwAttributeBinding.BindingType == eBindingType.ATT && oGwAttributeBinding.Selected)
                                        {
                                            IType oType = TypeBuilder.GetInstance().Build(oGwAttibute.SNVTType);
                                            oGwAttributeBinding.Value = oType.CreateValue(oXmlGwBinding.Attributes["DefaultValue"].Value);
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Creates the attributes of one Sys91 point from the rows DBase returns for its subtype
        /// and item, builds and preselects their bindings, then replaces the point's attribute
        /// list.
        /// </summary>
        private void pBuildSys91Attributes(GatewayDevPoint oGwPoint, string strSubType)
        {
            string strShortName = oGwPoint.ShortName;
            string strItem = oGwPoint.ItemNumber;

            DBase oDBase = DBase.GetInstance();
            IList<IGatewayDevAttribute> oGwAtrribList = new List<IGatewayDevAttribute>();

            XmlNodeList oGwAttributeNodeList = oDBase.GetSys91Attributes(strSubType, strItem);

            foreach (XmlNode oXmlGwAttribute in oGwAttributeNodeList)
            {
                // Attribute short names are prefixed with the point's short name, e.g. point "AI1"
                // and row "VAL" give "AI1_VAL"; saved Name values must equal this composite for
                // the Sys91 update to match.
                string strAttObjName = strShortName + "_" + oXmlGwAttribute.Attributes["ShortName"].Value;
                string strDescription = oXmlGwAttribute.Attributes["Description"].Value;
                string strMappingID = oXmlGwAttribute.Attributes["MappingID"].Value;
                string strBindingID = oXmlGwAttribute.Attributes["BindingID"].Value;
                // For Sys91 the Offset column serves as the attribute number.
                string strAttNumber = oXmlGwAttribute.Attributes["Offset"].Value;
                string strSNVTTyep = oDBase.GetSNVTType(strMappingID);
                string strSNVTCompatibleList = oDBase.GetSNVTCompatibleList(strMappingID);
                int nBitset = 0;

                // BitNumber is optional; when present it must be an integer string or
                // Convert.ToInt32 throws.
                if (oXmlGwAttribute.Attributes["BitNumber"] != null)
                {
                    nBitset = Convert.ToInt32(oXmlGwAttribute.Attributes["BitNumber"].Value);
                }

                IGatewayDevAttribute oGwAttribute = new GatewayDeviceAttribute(oGwPoint, strAttObjName, strDescription, strAttNumber, strSNVTTyep, strSNVTCompatibleList, nBitset);
                ((GatewayDeviceAttribute)oGwAttribute).SetCosReading(DBase.GetInstance().IsCosReadingSupported(oGwAttribute));
                ((GatewayDeviceAttribute)oGwAttribute).SetDisplayWritable(DBase.GetInstance().IsDisplayWritable(oGwAttribute));
                oGwAtrribList.Add(oGwAttribute);

                string strRef1 = "";

                // ItemType picks the leading reference field: R gives 1, W and DW give 2, and any
                // other value leaves it empty.
                switch (oXmlGwAttribute.Attributes["ItemType"].Value)
                {
                    case "R":
                        strRef1 = "1";
                        break;
                    case "W":
                    case "DW":
                        strRef1 = "2";
                        break;
                }

                // Example: ItemType W, item "100" and offset "3" give the reference "2,100,3".
                string strRef = strRef1 + "," + strItem + "," + oGwAttribute.AttributeNumber;

                // Bindings must exist before the lines below, which look them up by type.
                pBuildSys91AttributeBindings(oGwAttribute, strBindingID, strRef);
                IGatewayDevAttribBinding readBiding = oGwAttribute.GetBinding(eBindingType.IN);

                if (readBiding != null)
                {
                    // The IN binding gets None as its current command.
                    readBiding.N2Cmd = N2Commands.Instance[eN2ProtocolCommand.None];
                }
                // Default binding names must be eBindingType member names, or Enum.Parse throws;
                // each binding of a listed type is marked selected.
                foreach (string strBinding in DBase.GetInstance().GetDefaultBindings(strBindingID))
                {
                    eBindingType oDefaultBinding = (eBindingType)Enum.Parse(typeof(eBindingType), strBinding);

                    if (oGwAttribute.GetBinding(oDefaultBinding) != null)
                    {
                        oGwAttribute.GetBinding(oDefaultBinding).Selected = true;
                    }
                }
            }
            oGwPoint.Attributes = oGwAtrribList;
        }

        /// <summary>
        /// Creates the N2 attributes for one point from the rows DBase returns for its region,
        /// drops attributes DBase reports disabled, and builds their bindings. Default bindings are
        /// selected only when building from a PRN profile.
        /// </summary>
        private void pBuildN2Attributes(IGatewayDevPoint oGwPoint, bool bBuildingFromPRN)
        {
            IList<IGatewayDevAttribute> oGwAtrribList = new List<IGatewayDevAttribute>();
            string strItem = oGwPoint.ItemNumber;
            string strRegion = oGwPoint.Region;

            DBase oDBase = DBase.GetInstance();
            XmlNodeList oGwAttributeNodeList = oDBase.GetN2Attributes(strRegion);

            foreach (XmlNode oXmlGwAttribute in oGwAttributeNodeList)
            {
                string strAttObjName = oGwPoint.ShortName + "_" + oXmlGwAttribute.Attributes["ShortName"].Value;
                string strDescription = oXmlGwAttribute.Attributes["Description"].Value;
                string strMappingID = oXmlGwAttribute.Attributes["MappingID"].Value;
                string strBindingID = oXmlGwAttribute.Attributes["BindingID"].Value;
                // For N2 the ID column is the attribute number, and the bit set is always zero.
                string strAttNumber = oXmlGwAttribute.Attributes["ID"].Value;
                string strSNVTCompatibleList = oDBase.GetSNVTCompatibleList(strMappingID);
                string strSNVTTyep = oDBase.GetSNVTType(strMappingID);

                GatewayDeviceAttribute oGwAttribute = new GatewayDeviceAttribute(oGwPoint, strAttObjName, strDescription, strAttNumber, strSNVTTyep, strSNVTCompatibleList, 0);

                // IsCosReadingSupported is queried for every attribute, including ones that are
                // then dropped as disabled.
                oGwAttribute.SetCosReading(DBase.GetInstance().IsCosReadingSupported(oGwAttribute));
                if (!DBase.GetInstance().IsAttributeDisabled(oGwAttribute))
                {
                    oGwAtrribList.Add(oGwAttribute);

                    // Example: region "3", item "4" and attribute "12" give the reference
                    // "3,4,12".
                    string strRef = strRegion + "," + strItem + "," + oGwAttribute.AttributeNumber;

                    pBuildN2AttributeBindings(oGwAttribute, strBindingID, strRef);

                    if (bBuildingFromPRN)
                    {
                        foreach (string strBinding in DBase.GetInstance().GetDefaultBindings(strBindingID))
                        {
                            // The PRN entry selects IN for an Input point and OUT for an Output
                            // point; an Undefined direction selects nothing.
                            if (strBinding == "PRN")
                            {
                                switch (oGwPoint.Direction)
                                {
                                    case eDirection.Input:
                                        if (oGwAttribute.GetBinding(eBindingType.IN) != null)
                                        {
                                            oGwAttribute.GetBinding(eBindingType.IN).Selected = true;
                                        }
                                        break;
                                    case eDirection.Output:
                                        if (oGwAttribute.GetBinding(eBindingType.OUT) != null)
                                        {
                                            oGwAttribute.GetBinding(eBindingType.OUT).Selected = true;
                                        }
                                        break;
                                    case eDirection.Undefined:
                                        break;
                                }
                            }
                            else
                            {
                                // Any other default name must parse as an eBindingType member.
                                eBindingType oDefaultBinding = (eBindingType)Enum.Parse(typeof(eBindingType), strBinding);

                                if (oGwAttribute.GetBinding(oDefaultBinding) != null)
                                {
                                    oGwAttribute.GetBinding(oDefaultBinding).Selected = true;
                                }
                            }
                        }
                    }
                }
            }
            oGwPoint.Attributes = oGwAtrribList;
        }

        /// <summary>
        /// Looks in the point's GwAtts node for a child whose ID and Name both equal the
        /// attribute's number and short name; returns null when GwAtts is missing or nothing
        /// matches.
        /// </summary>
        private XmlNode pFindSys91AttributeNode(GatewayDeviceAttribute oGwAttribute, XmlNode oXmlGwPoint)
        {
            XmlNode oXmlNodeAttributes = oXmlGwPoint.SelectSingleNode("GwAtts");

            if (oXmlNodeAttributes == null)
            {
                return null;
            }

            foreach (XmlNode oXmlNodeAttribute in oXmlNodeAttributes.ChildNodes)
            {
                string strId = oXmlNodeAttribute.Attributes["ID"].Value;
                string strShortName = oXmlNodeAttribute.Attributes["Name"].Value;

                if (oGwAttribute.AttributeNumber == strId && oGwAttribute.ShortName == strShortName)
                {
                    return oXmlNodeAttribute;
                }
            }
            return null;
        }

        /// <summary>
        /// Returns the first GwBind child whose BindType equals the binding type's name, or null
        /// when none does.
        /// </summary>
        private XmlNode pFindSys91BindingXmlNode(GatewayDevAttributeBinding oGwAttributeBinding, XmlNode oXmlNodeBindings)
        {
            foreach (XmlNode oXmlChildNode in oXmlNodeBindings.ChildNodes)
            {
                if (oGwAttributeBinding.BindingType.ToString() == oXmlChildNode.Attributes["BindType"].Value)
                {
                    return oXmlChildNode;
                }
            }
            return null;
        }

        /// <summary>
        /// Creates one unselected binding per row DBase returns for the binding ID, each with the
        /// shared reference and a fixed single-command list: None for IN and ATT, OnDemandRead for
        /// OUT. Any other binding type gets an empty list, and every binding is kept.
        /// </summary>
        private void pBuildSys91AttributeBindings(IGatewayDevAttribute oGwAttibute, string strBindingID, string strReference)
        {
            IList<IGatewayDevAttribBinding> oGwAttribBindingList = new List<IGatewayDevAttribBinding>();

            DBase oDBase = DBase.GetInstance();

            XmlNodeList oXmlBindingNodeList = oDBase.GetBindings(strBindingID);
            List<IN2ProtocolCommand> oN2CommandList;

            foreach (XmlNode oXmlBinding in oXmlBindingNodeList)
            {
                oN2CommandList = new List<IN2ProtocolCommand>();

                GatewayDevAttributeBinding oGwAttribBinding = new GatewayDevAttributeBinding(oGwAttibute, oXmlBinding.Attributes["ID"].Value, false);

                oGwAttribBinding.Reference = strReference;
                switch (oGwAttribBinding.BindingType)
                {
                    case eBindingType.IN:
                        oN2CommandList.Add(N2Commands.Instance[eN2ProtocolCommand.None]);
                        break;
                    case eBindingType.OUT:
                        oN2CommandList.Add(N2Commands.Instance[eN2ProtocolCommand.OnDemandRead]);
                        break;
                    case eBindingType.ATT:
                        oN2CommandList.Add(N2Commands.Instance[eN2ProtocolCommand.None]);
                        break;
                }
                oGwAttribBinding.SetSupportedN2Commands(oN2CommandList);
                oGwAttribBindingList.Add(oGwAttribBinding);
            }
            oGwAttibute.Bindings = oGwAttribBindingList;
        }

        /// <summary>
        /// Creates N2 bindings from the DBase rows for the binding ID, filtering supported write
        /// commands by the device's master class. IN and OUT bindings are always kept; an ATT
        /// binding is kept only when its filtered list holds None or OverrideAcknowledge, and other
        /// types are dropped.
        /// </summary>
        private void pBuildN2AttributeBindings(GatewayDeviceAttribute oGwAttribute, string strBindingID, string strReference)
        {
            IList<IN2CmdExtendedInfo> oGwN2CmdList = null;
            IList<IGatewayDevAttribBinding> oGwAttribBindingList = new List<IGatewayDevAttribBinding>();

            XmlNodeList oXmlBindingNodeList = DBase.GetInstance().GetBindings(strBindingID);
            bool fAddBinding;

            foreach (XmlNode oXmlBinding in oXmlBindingNodeList)
            {
                fAddBinding = false;
                List<IN2ProtocolCommand> oN2CommandList = new List<IN2ProtocolCommand>();
                GatewayDevAttributeBinding oGwAttribBinding = new GatewayDevAttributeBinding(oGwAttribute, oXmlBinding.Attributes["ID"].Value, false);

                oGwAttribBinding.Reference = strReference;
                switch (oGwAttribBinding.BindingType)
                {
                    case eBindingType.IN:
                        fAddBinding = true;
                        oGwN2CmdList = DBase.GetInstance().GetSupportedWriteCommands(oGwAttribBinding);
                        foreach (N2CmdExtendedInfo oN2Command in oGwN2CmdList)
                        {
                            if (oN2Command.IsMasterDeviceClassSupported(oGwAttribute.GwPoint.GwDevice.MasterDeviceClass))
                            {
                                // The first supported command becomes current, and any command
                                // flagged IsDefault then replaces it, so the last default in list
                                // order wins; e.g. commands A, B (default), C end with B.
                                if (oGwAttribBinding.N2Cmd == null)
                                {
                                    oGwAttribBinding.N2Cmd = oN2Command.N2Cmd;
                                }
                                oN2CommandList.Add(oN2Command.N2Cmd);
                                if (oN2Command.IsDefault)
                                {
                                    oGwAttribBinding.N2Cmd = oN2Command.N2Cmd;
                                }
                            }
                        }
                        // An IN binding must end with a current command; the assertion fails when
                        // no write command supports the master class.
                        Check.Assert(oGwAttribBinding.N2Cmd != null, "GatewayDeviceBuilder.pBuildN2AttributeBindings() - Cannot find default Write Command");
                        break;
                    case eBindingType.OUT:
                        fAddBinding = true;
                        // OUT bindings support only OnDemandRead and get no current command here.
                        oN2CommandList.Add(N2Commands.Instance[eN2ProtocolCommand.OnDemandRead]);
                        break;
                    case eBindingType.ATT:
                        oGwN2CmdList = DBase.GetInstance().GetSupportedWriteCommands(oGwAttribBinding);
                        foreach (N2CmdExtendedInfo oN2Command in oGwN2CmdList)
                        {
                            if (oN2Command.IsMasterDeviceClassSupported(oGwAttribute.GwPoint.GwDevice.MasterDeviceClass))
                            {
                                oN2CommandList.Add(oN2Command.N2Cmd);
                                if (oN2Command.N2Cmd.ID == (int)eN2ProtocolCommand.None)
                                {
                                    fAddBinding = true;
                                }
                                // OverrideAcknowledge also becomes the ATT binding's current
                                // command; with only None the binding is kept without a current
                                // command being set here.
                                if (oN2Command.N2Cmd.ID == (int)eN2ProtocolCommand.OverrideAcknowledge)
                                {
                                    oGwAttribBinding.N2Cmd = oN2Command.N2Cmd;
                                    fAddBinding = true;
                                }
                            }
                        }
                        break;
                }
                // The command list is set even on bindings that are then discarded.
                oGwAttribBinding.SetSupportedN2Commands(oN2CommandList);
                if (fAddBinding)
                {
                    oGwAttribBindingList.Add(oGwAttribBinding);
                }
            }
            oGwAttribute.Bindings = oGwAttribBindingList;
        }
    }

}
