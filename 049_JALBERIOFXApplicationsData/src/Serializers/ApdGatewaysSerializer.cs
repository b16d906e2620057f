/*
 * Turns an application's gateway devices into one XML tree built in the caller's document.
 * Serialize creates the GatewayDevices element and hands each device to pSerializeGwDevice, which
 * writes the device attributes and nests its points and their attributes. pSerializeGwAttribute
 * then adds the bindings of each attribute. The tree is returned without being attached, so the
 * caller decides where it goes. An empty collection adds no wrapper element at any level: devices,
 * points, attributes or bindings.
 */
using System.Xml;

using JALBERIO.Common.Application;
using JALBERIO.Common.Devices.Gateway;
using JALBERIO.Utilities.Converters;
using JALBERIO.Utilities.Xml;

namespace JALBERIO.FX.Applications.Data.Serializers
{
    /// <summary>
    /// Writes the gateway devices of an application as GatewayDevices/GwDev, the form
    /// GatewayDevicesParserV5 and the device factory's gateway updates read back.
    /// </summary>
    public class ApdGatewaysSerializer
    {
        protected const string XML_ELEM_GATEWAYDEVICES = "GatewayDevices";

        /// <summary>
        /// Returns null, not an empty element, when GatewayDevices is null or has no entries, so
        /// callers must check before appending the result.
        /// </summary>
        public XmlElement Serialize(XmlDocument destDoc, IApplication oApplication)
        {
            XmlElement oGatewaysEl = null;

            if (oApplication.GatewayDevices != null && oApplication.GatewayDevices.Count > 0)
            {
                oGatewaysEl = destDoc.CreateElement(XML_ELEM_GATEWAYDEVICES);
                // Devices are appended in the order the collection enumerates them.
                foreach (IGatewayDevice oGwDevice in oApplication.GatewayDevices)
                {
                    oGatewaysEl.AppendChild(pSerializeGwDevice(destDoc, oGwDevice));
                }
            }

            return oGatewaysEl;
        }

        private XmlElement pSerializeGwDevice(XmlDocument destDoc, IGatewayDevice oGwDevice)
        {
            XmlElement oGwDevEl = destDoc.CreateElement("GwDev");
            oGwDevEl.SetAttribute("Name", oGwDevice.Name);
            // Only Sys91 keeps its own name; every other gateway type value is written as N2Open.
            oGwDevEl.SetAttribute("Protocol", oGwDevice.GatewayType == eGwDeviceType.Sys91 ? "Sys91" : "N2Open");
            oGwDevEl.SetAttribute("Address", oGwDevice.Address.ToString());
            oGwDevEl.SetAttribute("Type", oGwDevice.GatewaySubType);
            oGwDevEl.SetAttribute("Key", oGwDevice.Key);

            // XmlUtility.AddNode serves as both create and attach here, since the returned
            // GwPoints element is never appended explicitly; it is made once per device and only
            // when there is at least one point.
            if (oGwDevice.Points != null && oGwDevice.Points.Count > 0)
            {
                XmlElement oGwPointsEl = XmlUtility.AddNode(destDoc, oGwDevEl, "GwPoints");
                foreach (IGatewayDevPoint oGwPoint in oGwDevice.Points)
                {
                    XmlElement oGwPointEl = XmlUtility.AddNode(destDoc, oGwPointsEl, "GwPoint");
                    // The point's Name attribute takes the point's ShortName.
                    oGwPointEl.SetAttribute("Name", oGwPoint.ShortName);
                    oGwPointEl.SetAttribute("Description", oGwPoint.Description);
                    oGwPointEl.SetAttribute("ItemNum", oGwPoint.ItemNumber);
                    oGwPointEl.SetAttribute("Region", oGwPoint.Region);

                    // GwAtts follows the same rule as GwPoints: no attributes, no wrapper element.
                    if (oGwPoint.Attributes != null && oGwPoint.Attributes.Count > 0)
                    {
                        XmlElement oGwAttsEl = XmlUtility.AddNode(destDoc, oGwPointEl, "GwAtts");
                        foreach (IGatewayDevAttribute oGwAttribute in oGwPoint.Attributes)
                        {
                            pSerializeGwAttribute(destDoc, oGwAttsEl, oGwAttribute);
                        }
                    }
                }
            }

            return oGwDevEl;
        }

        /// <summary>
        /// Writes one GwAtt under oGwAttsEl and then its selected bindings. Selected goes through
        /// BaseConverter.BoolToNumericString, so it is a numeric string rather than true/false
        /// text.
        /// </summary>
        private void pSerializeGwAttribute(XmlDocument destDoc, XmlElement oGwAttsEl, IGatewayDevAttribute oGwAttribute)
        {
            XmlElement oGwAttEl = XmlUtility.AddNode(destDoc, oGwAttsEl, "GwAtt");
            oGwAttEl.SetAttribute("ID", oGwAttribute.AttributeNumber);
            oGwAttEl.SetAttribute("Name", oGwAttribute.ShortName);
            oGwAttEl.SetAttribute("Selected", BaseConverter.BoolToNumericString(oGwAttribute.Selected));

            // With null Bindings the GwAtt element stays, with its ID, Name and Selected, but has
            // no GwBinds child.
            if (oGwAttribute.Bindings == null)
            {
                return;
            }

            // GwBinds is created lazily on the first selected binding. For example, three bindings
            // with only the second selected give one GwBinds holding one GwBind. If none is
            // selected, no empty GwBinds element is written.
            XmlElement oGwBindsEl = null;
            foreach (IGatewayDevAttribBinding oBinding in oGwAttribute.Bindings)
            {
                // Only the selected bindings are written; a binding missing from the file is
                // read back as not selected.
                if (!oBinding.Selected)
                {
                    continue;
                }
                if (oGwBindsEl == null)
                {
                    oGwBindsEl = XmlUtility.AddNode(destDoc, oGwAttEl, "GwBinds");
                }

                XmlElement oGwBindEl = XmlUtility.AddNode(destDoc, oGwBindsEl, "GwBind");
                oGwBindEl.SetAttribute("BindType", oBinding.BindingType.ToString());
                // Mode and ProtocolCommand are optional attributes written from the IDs of IOMode
                // and N2Cmd, and only when those objects are set.
                if (oBinding.IOMode != null)
                {
                    oGwBindEl.SetAttribute("Mode", oBinding.IOMode.ID.ToString());
                }
                if (oBinding.N2Cmd != null)
                {
                    oGwBindEl.SetAttribute("ProtocolCommand", oBinding.N2Cmd.ID.ToString());
                }
                // Only ATT bindings carry DefaultValue, and only when they have a value. Other
                // binding types never write it, even if Value is set.
                if (oBinding.BindingType == eBindingType.ATT && oBinding.Value != null)
                {
                    oGwBindEl.SetAttribute("DefaultValue", oBinding.Value.Serialize());
                }
            }
        }
    }
}
