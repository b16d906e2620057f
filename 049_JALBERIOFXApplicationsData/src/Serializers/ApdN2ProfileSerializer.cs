/*
 * Builds an N2Profile element for an N2 FX profile. Regions and their on-network points are
 * written first, then a Records element for the custom points that are on the network. Each record
 * carries a PointKey and, when a compiling dictionary is supplied, the application reference for
 * that key.
 */
using System;
using System.Xml;

using JALBERIO.Common.Network.N2;
using JALBERIO.Common.Application.Compiler;
using JALBERIO.Common.Items;
using JALBERIO.Common.Devices;

namespace JALBERIO.FX.Applications.Data.Serializers
{
    /// <summary>
    /// Writes the N2 point mapping of a profile, with records for its custom points.
    /// </summary>
    public class ApdN2ProfileSerializer
    {
        private IDevice _device;

        public ApdN2ProfileSerializer(IDevice device)
        {
            _device = device;
        }

        /// <summary>
        /// Returns null for a null profile, or when neither the region pass nor the records
        /// produced anything to write.
        /// </summary>
        public XmlNode Serialize(IN2FXProfile oProfile, ICompilingDictionary oCompilingDictionary)
        {
            if (oProfile == null)
                return null;

            XmlDocument oXmlDoc = null;

            XmlNode oRootNode, oRecordsNode, oRecordNode;
            XmlAttribute oAttribute;
            bool bhasPonints = false;
            // r 11010716
            oRootNode = pSerializeN2Profile(oProfile); // Take Out-of-the-box dynamic mapping of points as well

            if (oRootNode == null)
            {
                oXmlDoc = new XmlDocument();
                oRootNode = oXmlDoc.CreateNode(XmlNodeType.Element, "N2Profile", "");
            }
            else
            {
                // Using the region document's owner keeps Records in the same XmlDocument as the
                // Region elements, so AppendChild below works without importing nodes.
                oXmlDoc = oRootNode.OwnerDocument;
                bhasPonints = true;
            }

            oRecordsNode = oXmlDoc.CreateNode(XmlNodeType.Element, "Records", "");
            foreach (ICustomPoint cp in oProfile.CustomPoints)
            {//Commenting the line below causes problems writing System Variables.
                // Only custom points on the network get a Record; the rest are skipped entirely.
                if (cp.OnTheNetwork)
                {
                    oRecordNode = oRecordsNode.AppendChild(oXmlDoc.CreateNode(XmlNodeType.Element, "Record", ""));
                    oAttribute = oRecordNode.Attributes.Append(oXmlDoc.CreateAttribute("PointKey"));
                    oAttribute.Value = cp.Item.Key;

                    // Without a dictionary the record still gets a PointKey, but the points flag
                    // is not raised here.
                    if (oCompilingDictionary != null)
                    {
                        oAttribute = oRecordNode.Attributes.Append(oXmlDoc.CreateAttribute("PointReference"));
                        String strAppRef = "";
                        strAppRef = oCompilingDictionary.GetApplicationReference(cp.Item.Key);
                        oAttribute.Value = strAppRef;
                        bhasPonints = true;
                    }
                }
            }

            if (!bhasPonints)
                return null;

            // Records is appended after all Region elements, even when it has no children.
            oRootNode.AppendChild(oRecordsNode);
            return oRootNode;
        }

        // r 11010716
        private XmlNode pSerializeN2Profile(IN2Profile n2Profile)
        {
            // Returns null only for a null profile; otherwise it builds a new document with one
            // Region per region and one Point per on-network point.
            if (n2Profile == null)
                return null;

            XmlDocument oXmlDoc = new XmlDocument();
            XmlNode oRootNode = oXmlDoc.CreateNode(XmlNodeType.Element, "N2Profile", "");
            XmlNode oRegionNode, oNode;
            XmlAttribute oAttribute;

            foreach (IN2Region oRegion in n2Profile.Regions)
            {
                oRegionNode = oRootNode.AppendChild(oXmlDoc.CreateNode(XmlNodeType.Element, "Region", ""));
                oAttribute = oRegionNode.Attributes.Append(oXmlDoc.CreateAttribute("ID"));
                // The region Index is cast to int, so the ID holds its numeric value rather than
                // an enum name.
                oAttribute.Value = ((int)oRegion.Index).ToString();

                foreach (IN2Point oPoint in oRegion.Points)
                {
                    if (oPoint.OnTheNetwork)
                    {
                        oNode = oRegionNode.AppendChild(oXmlDoc.CreateNode(XmlNodeType.Element, "Point", ""));
                        oAttribute = oNode.Attributes.Append(oXmlDoc.CreateAttribute("Number"));
                        oAttribute.Value = oPoint.ObjectNumber.ToString();
                        oAttribute = oNode.Attributes.Append(oXmlDoc.CreateAttribute("SName"));
                        oAttribute.Value = oPoint.ShortName;
                        oAttribute = oNode.Attributes.Append(oXmlDoc.CreateAttribute("LName"));
                        oAttribute.Value = oPoint.LongName;
                        oAttribute = oNode.Attributes.Append(oXmlDoc.CreateAttribute("PointKey"));
                        // PointKey requires each on-network point to have an Item; a null Item
                        // throws NullReferenceException here.
                        oAttribute.Value = oPoint.Item.Key;
                    }
                }
            }

            return oRootNode;
        }

    }

}
