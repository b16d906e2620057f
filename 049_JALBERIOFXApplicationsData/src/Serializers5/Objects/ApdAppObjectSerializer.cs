/*
 * Writes one contained application object as an XML element named after its SwID. The element
 * holds UserName, optional device and IOM identifiers chosen by the interfaces the object
 * implements, and its canvas position. Attribute values go under Attributes, and UI-visible
 * outputs are listed under Outputs with IsDisplayable=1; both are written only when the object has
 * at least one attribute. Serialize is virtual, so the per-kind serializers chosen by the macro
 * serializer can build on this element.
 */
using System.Xml;
using JALBERIO.Common.Macro;
using JALBERIO.Common.Items;
using JALBERIO.Utilities.Xml;
using JALBERIO.Common.Drawing;
using JALBERIO.Common.Types;
using JALBERIO.Common.Devices;
using JALBERIO.Utilities.Drawing;

namespace JALBERIO.FX.Applications.Data.Serializers5.Objects
{
    public class ApdAppObjectSerializer
    {

        public virtual XmlElement Serialize(XmlDocument destDoc, IApplicationElement oElement)
        {
            // SwID becomes the element name, so it must be a valid XML name or CreateElement
            // throws.
            XmlElement ret = destDoc.CreateElement(oElement.SwID);
            XmlUtility.AddNode(destDoc, ret, "UserName", oElement.UserName);

            if (oElement is JALBERIO.Common.Objects.IExternalDeviceLinkedObject)
            {
                XmlUtility.AddNode(destDoc, ret, "DevKey", ((JALBERIO.Common.Objects.IExternalDeviceLinkedObject)oElement).RelatedDeviceKey);
            }

            if (oElement is JALBERIO.Common.Objects.IIOMObject)
            {
                XmlUtility.AddNode(destDoc, ret, "IomObjID", ((JALBERIO.Common.Objects.IIOMObject)oElement).ObjectIndex.ToString());
            }

            if (oElement is JALBERIO.Common.Objects.IIOMVirtualObject)
            {
                XmlUtility.AddNode(destDoc, ret, "IomObjectKey", ((JALBERIO.Common.Objects.IIOMVirtualObject)oElement).ObjectKey);
            }

            GraphicPoint oLocation = ((JALBERIO.Common.Drawing.ICanvasElement)oElement).Location;
            XmlUtility.AddNode(destDoc, ret, "X_Position", oLocation.X.ToString());
            XmlUtility.AddNode(destDoc, ret, "Y_Position", oLocation.Y.ToString());
            // The Outputs handling sits inside this check, so an object without attributes writes
            // no Outputs even if some of its outputs are visible.
            if (oElement.Attributes.Count > 0)
            {
                XmlElement oAttrs = destDoc.CreateElement("Attributes");
                ret.AppendChild(oAttrs);
                JALBERIO.Common.Items.IAttribute oAttr;
                foreach (JALBERIO.Common.Items.IApplicationItem oItem in oElement.Attributes) {
                    oAttr = (JALBERIO.Common.Items.IAttribute) oItem;
                    XmlUtility.AddNode(destDoc, oAttrs, oAttr.Name, pGetSerializedValue(oAttr.Value));
                }

                XmlElement oOutputs = destDoc.CreateElement("Outputs");
                int nCount = 0;
                foreach (JALBERIO.Common.Items.IOutput oOutput in oElement.Outputs) {
                    if (((JALBERIO.Common.Items.IInternalItem)oOutput).IsUIVisible)
                    {
                        XmlElement ell = XmlUtility.AddNode(destDoc, oOutputs, ((JALBERIO.Common.Items.IItem)oOutput).Name);
                        ell.SetAttribute("IsDisplayable", "1");
                        nCount += 1;
                    }
                }

                // Outputs is attached only when at least one output is UI-visible.
                if (nCount > 0)
                {
                    ret.AppendChild(oOutputs);
                }
            }
            return ret;
        }

        /// <summary>
        /// Returns null for a null value and the numeric state for an enum value. For a struct, it
        /// serializes each field recursively, each followed by a space. For example, fields
        /// serializing to 1 and 2 give "1 2 " with a trailing space, and a null field adds only the
        /// space.
        /// </summary>
        private string pGetSerializedValue(JALBERIO.Common.Types.IValue oValue)
        {
            string ret = "";
            if (oValue == null)
            {
                return null;
            }
            if (oValue is JALBERIO.Common.Types.IEnumValue)
            {
                JALBERIO.Common.Types.IEnumValue oEnum = (JALBERIO.Common.Types.IEnumValue) oValue;
                ret = oEnum.ToState().Value.ToString();
            }
            else if (oValue is JALBERIO.Common.Types.IStructValue )
            {
                JALBERIO.Common.Types.IStructValue oStruct = (JALBERIO.Common.Types.IStructValue) oValue;
                foreach (JALBERIO.Common.Types.IValue oFld in oStruct.Fields)
                {
                    ret = ret + pGetSerializedValue(oFld) + " ";
                }
            }
            else
            {
                ret = oValue.Serialize();
            }
            return ret;
        }
    }
}
