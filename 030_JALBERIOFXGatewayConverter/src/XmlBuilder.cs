/*
 * Serialises gateway devices to XML text: a GwDev element carrying the device's name, protocol,
 * address, type and key, with its points, their attributes and each attribute's binds nested
 * below. An attribute's GwObjID is the 1-based position, within the device's NewAppObjects, of the
 * first object whose profile holds an item with that attribute's name.
 * BuildGatewayDevicesXmlStream adds a GwObjs list numbered the same way, so the two can be
 * matched. Protocol commands come from the gateway DBase singleton, using the master device name
 * and firmware version held in Globals.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Text;
using System.Xml;
using JALBERIO.FX.Devices.Gateway;

namespace JALBERIO.FX.GatewayConverter
{
    internal static class XmlBuilder
    {
        internal static string BuildDeviceXmlStream(GwDevice oGwDevice)
        {
            XmlDocument oXmlDoc = new XmlDocument();
            XmlUtility oXmlUtility = new XmlUtility(oXmlDoc);

            XmlNode oRootNode = null;
            XmlNode oGwPoints = null;
            XmlNode oGwPoint = null;
            XmlNode oGwAtts = null;
            XmlNode oGwAtt = null;
            XmlNode oGwBinds = null;
            XmlNode oGwBind = null;

            // Resolved once per device and used only when choosing the write command of an
            // attribute bind.
            string strMasterDeviceFwCode = Devices.Gateway.DBase.GetInstance().GetMasterDeviceFwType(
                Globals.MasterDeviceName, Globals.MasterDeviceFirmwareVersion);

            // <GwDev Name Protocol Type Address> 
            oRootNode = oXmlUtility.AppendNode(oXmlDoc, "GwDev");
            oXmlUtility.AppendAttribute(oRootNode, "Name", oGwDevice.UserName);
            oXmlUtility.AppendAttribute(oRootNode, "Protocol", oGwDevice.Type);
            oXmlUtility.AppendAttribute(oRootNode, "Address", oGwDevice.Address.ToString());
            oXmlUtility.AppendAttribute(oRootNode, "Type", oGwDevice.SubType);
            oXmlUtility.AppendAttribute(oRootNode, "Key", oGwDevice.Key);

            // A device without points yields just the GwDev element, with no GwPoints child.
            if (null == oGwDevice.GwPoints)
                return oXmlDoc.OuterXml;
            if (0 == oGwDevice.GwPoints.Count)
                return oXmlDoc.OuterXml;

            oGwPoints = oXmlUtility.AppendNode(oRootNode, "GwPoints");

            foreach (IGwPoint oNewGwPoint in oGwDevice.GwPoints)
            {
                //  <GwPoint ID...>
                oGwPoint = oXmlUtility.AppendNode(oGwPoints, "GwPoint");
                oXmlUtility.AppendAttribute(oGwPoint, "Name", oNewGwPoint.ShortName);
                oXmlUtility.AppendAttribute(oGwPoint, "Description", oNewGwPoint.Description);

                // The point fields written depend on the device type; any type other than the two
                // cases below gets only Name and Description. Selected is written only when the
                // point is enabled, and is otherwise absent rather than "0".
                switch (oNewGwPoint.Device.Type)
                {
                    case "N2Open":
                        oXmlUtility.AppendAttribute(oGwPoint, "Region", oNewGwPoint.TypeID);
                        oXmlUtility.AppendAttribute(oGwPoint, "ItemNum", oNewGwPoint.ID);
                        if (oNewGwPoint.Enabled)
                        {
                            oXmlUtility.AppendAttribute(oGwPoint, "Selected", "1");
                        }
                        break;

                    case "Sys91":
                        oXmlUtility.AppendAttribute(oGwPoint, "ItemNum", oNewGwPoint.TypeID);
                        break;
                }

                // Points without attributes get no GwAtts element.
                if (0 == oNewGwPoint.Attributes.Count)
                    continue;

                oGwAtts = oXmlUtility.AppendNode(oGwPoint, "GwAtts");

                foreach (IGwAttribute oNewGwAttrib in oNewGwPoint.Attributes)
                {
                    // Hack to remove Analog value SyetemModeSetting from Equipment Controller device export
                    if (oGwDevice.Type == "N2Open")
                    {
                        if (oNewGwAttrib.GwPoint.TypeID == "5")
                        {
                            if (oNewGwAttrib.AttributeNumber == "1")
                            {
                                if (oNewGwAttrib.BindAsInput)
                                {
                                    continue;
                                }

                            }
                        }
                    }

                    // Stays null for a device type other than the two handled below, in which case
                    // the GwAtt gets no Name.
                    string strAttribName = null;

                    //  <GwAtt ID ...>
                    oGwAtt = oXmlUtility.AppendNode(oGwAtts, "GwAtt");
                    switch (oNewGwPoint.Device.Type)
                    {
                        case "N2Open":
                            strAttribName = oNewGwAttrib.ShortName;
                            oXmlUtility.AppendAttribute(oGwAtt, "Name", strAttribName);
                            break;

                        case "Sys91":
                            // For the second type the point's name is put in front, e.g. point
                            // "Fan" and attribute "Cmd" give "Fan_Cmd"; pGetGwObjectID then looks
                            // for this same name in the profiles.
                            strAttribName = oNewGwPoint.ShortName + "_" + oNewGwAttrib.ShortName;
                            oXmlUtility.AppendAttribute(oGwAtt, "Name", strAttribName);
                            break;
                    }

                    // With no new app objects GwObjID is written as "-1"; otherwise it is written
                    // only when a match is found, so an unmatched attribute gets no GwObjID at
                    // all.
                    if (0 == oNewGwAttrib.GwPoint.Device.NewAppObjects.Count)
                    {
                        oXmlUtility.AppendAttribute(oGwAtt, "GwObjID", "-1");
                    }
                    else
                    {
                        int iGwObjectID = pGetGwObjectID(oNewGwAttrib, strAttribName);

                        if (-1 != iGwObjectID)
                        {
                            oXmlUtility.AppendAttribute(oGwAtt, "GwObjID", iGwObjectID.ToString());
                        }
                    }

                    oXmlUtility.AppendAttribute(oGwAtt, "ID", oNewGwAttrib.AttributeNumber);

                    if (oNewGwAttrib.Enabled)
                        oXmlUtility.AppendAttribute(oGwAtt, "Selected", "1");

                    // Unbound attributes stop here. A bound one gets one GwBind for each of the
                    // input, output and attribute flags that is set, so up to three, and an empty
                    // GwBinds if none is set.
                    if (false == oNewGwAttrib.IsBound)
                        continue;

                    //  <GwBinds>
                    oGwBinds = oXmlUtility.AppendNode(oGwAtt, "GwBinds");

                    if (oNewGwAttrib.BindAsInput)
                    {
                        // <GwBind>
                        oGwBind = oXmlUtility.AppendNode(oGwBinds, "GwBind");
                        oXmlUtility.AppendAttribute(oGwBind, "BindType", "IN");
                        if (oGwDevice.Type == "N2Open")
                        {
                            // The input command is looked up from the point type, the attribute
                            // number, the master device name and the firmware version; other
                            // device types write "0".
                            string strDefaultWriteCommand = Devices.Gateway.DBase.GetInstance().GetDefaultWriteCommand(
                                oNewGwAttrib.GwPoint.TypeID, 
                                oNewGwAttrib.AttributeNumber, Globals.MasterDeviceName, Globals.MasterDeviceFirmwareVersion);
                            oXmlUtility.AppendAttribute(oGwBind, "ProtocolCommand", strDefaultWriteCommand);
                        }
                        else
                        {
                            oXmlUtility.AppendAttribute(oGwBind, "ProtocolCommand", 0.ToString());
                        }

                        oXmlUtility.AppendAttribute(oGwBind, "Mode", oNewGwAttrib.Mode.ToString());
                    }

                    if (oNewGwAttrib.BindAsOutput)
                    {
                        // <GwBind>
                        oGwBind = oXmlUtility.AppendNode(oGwBinds, "GwBind");
                        oXmlUtility.AppendAttribute(oGwBind, "BindType", "OUT");
                        // Output binds always carry the fixed command "2" and the attribute's
                        // mode.
                        oXmlUtility.AppendAttribute(oGwBind, "ProtocolCommand", 2.ToString());
                        oXmlUtility.AppendAttribute(oGwBind, "Mode", oNewGwAttrib.Mode.ToString());
                    }

                    if (oNewGwAttrib.BindAsAttribute)
                    {
                        // <GwBind>
                        oGwBind = oXmlUtility.AppendNode(oGwBinds, "GwBind");
                        oXmlUtility.AppendAttribute(oGwBind, "BindType", "ATT");
                        oXmlUtility.AppendAttribute(oGwBind, "Mode", "0"); // Always "By Link"

                        // An attribute without a value gets DefaultValue "0".
                        string strValue = (oNewGwAttrib.HasValue ? oNewGwAttrib.Value : "0");
                        oXmlUtility.AppendAttribute(oGwBind, "DefaultValue", strValue);

                        if (oGwDevice.Type == "N2Open")
                        {
                            N2Command oN2Command = null;

                            List<N2CmdExtendedInfo> oListWriteCommands =
                                Devices.Gateway.DBase.GetInstance().GetSupportedWriteCommands(oNewGwAttrib.GwPoint.TypeID, oNewGwAttrib.AttributeNumber);

                            // Picks the first write command with ID 0 or 3 that the master device
                            // firmware supports. If none qualifies, ProtocolCommand is 0, as for
                            // the other devices.
                            foreach (N2CmdExtendedInfo oN2CmdExt in oListWriteCommands)
                            {
                                if (oN2CmdExt.IsDevFwSupported(strMasterDeviceFwCode))
                                {
                                    if ((oN2CmdExt.N2Cmd.ID == 0) ||
                                        (oN2CmdExt.N2Cmd.ID == 3))
                                    {
                                        oN2Command = oN2CmdExt.N2Cmd;
                                        break;
                                    }
                                }
                            }

                            // Debug.Assert acts only in debug builds; elsewhere a missing command
                            // falls through to ProtocolCommand 0.
                            Debug.Assert(null != oN2Command,
                                "XmlBuilder.BuildDeviceXmlStream() - Can't find an available write command");

                            oXmlUtility.AppendAttribute(oGwBind, "ProtocolCommand", (null != oN2Command ? oN2Command.ID : 0).ToString());
                        }
                        else
                        {
                            oXmlUtility.AppendAttribute(oGwBind, "ProtocolCommand", 0.ToString());
                        }
                    }
                }
            }

            return oXmlDoc.OuterXml;
        }

        /// <summary>
        /// Builds each device separately, adds a GwObjs element listing the device's new app
        /// objects with their GlobalKey, and joins the results. The string holds the GwDev elements
        /// back to back with no common root, and it is empty when there are no devices.
        /// </summary>
        internal static string BuildGatewayDevicesXmlStream(GwDevices oGwDevices)
        {
            int iAppObjectID = 0;
            XmlNode oGwObjs = null;
            XmlNode oGwObj = null;

            XmlDocument oXmlDoc = new XmlDocument();
            XmlUtility oXmlUtility = new XmlUtility(oXmlDoc);

            StringBuilder oStrBuilder = new StringBuilder();

            foreach (GwDevice oGwDevice in oGwDevices)
            {
                string strGwDevice = BuildDeviceXmlStream(oGwDevice);
                // LoadXml replaces the content of the same XmlDocument instance, so the XmlUtility
                // created for it keeps working across devices.
                oXmlDoc.LoadXml(strGwDevice);

                // GwObjs is added even when the device has no new app objects, in which case it
                // stays empty.
                oGwObjs = oXmlUtility.AppendNode(oXmlDoc.DocumentElement, "GwObjs");
                iAppObjectID = 0;
                foreach (AppObject oAppObject in oGwDevice.NewAppObjects)
                {
                    // GwObj IDs are 1-based and restart for each device, matching the
                    // per-device positions used for GwAtt GwObjID.
                    iAppObjectID++;
                    oGwObj = oXmlUtility.AppendNode(oGwObjs, "GwObj");
                    oXmlUtility.AppendAttribute(oGwObj, "ID", iAppObjectID.ToString());
                    oXmlUtility.AppendAttribute(oGwObj, "GlobalKey", oAppObject.GlobalKey);
                }

                oStrBuilder.Append(oXmlDoc.OuterXml);
            }

            return oStrBuilder.ToString();
        }

        /// <summary>
        /// Counts positions from 1 and returns the first object whose profile has an input, output
        /// or attribute of that name, checked in that order; e.g. a match on the third object
        /// returns 3. The counter moves before the null-profile check, so objects without a profile
        /// still take up a number.
        /// </summary>
        static int pGetGwObjectID(IGwAttribute oGwAttrib, string strAttribName)
        {
            int iGwObjectID = 0;

            foreach (AppObject oAppObject in oGwAttrib.GwPoint.Device.NewAppObjects)
            {
                iGwObjectID++;

                if (null == oAppObject.Profile)
                    continue;

                if (null != oAppObject.Profile.FindInput(strAttribName))
                    return iGwObjectID;

                if (null != oAppObject.Profile.FindOutput(strAttribName))
                    return iGwObjectID;

                if (null != oAppObject.Profile.FindAttrib(strAttribName))
                    return iGwObjectID;
            }

            // No matching ObjectItem found
            return -1;
        }
    }
}
