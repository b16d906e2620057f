/*
 * Produces an XML listing of a LON profile's configuration properties, grouped by scope. A UCPTS
 * root holds a _5 element for SNVT-scope CPs and a _6 element for Configuration-scope CPs, each
 * created on first use and wrapping one child named "_" plus the ProgramID. Under that child every
 * CP gets a UCPT_<ResourceIndex> element with Name, SNVTType and a Default of "0". BuildXmlDoc
 * returns this document, while SaveBackwardCompatibility builds the same shape with plain
 * XmlDocument calls and writes it to a file. Both call LONProfileHelper.AssignResourceIndex on the
 * profile before reading ResourceIndex for element names, and both skip tuning CPs and CPs of any
 * other scope.
 */
#region Using Directives

using System;
using System.Xml;
using JALBERIO.Common.Items;
using JALBERIO.Utilities;
using JALBERIO.Utilities.Xml;

#endregion Using Directives

namespace JALBERIO.FX.Profiles.LON
{
    #region ClassDescription

    /// <remarks>
    /// Definition of LON UCPTS Builder
    /// </remarks>

    #endregion

    internal class UCPTsBuilder : JALBERIO.Common.Network.LON.IUCPTsBuilder
    {
        /// <summary>
        /// Root element name for BuildXmlDoc; SaveBackwardCompatibility uses XML_UCPTS, which holds
        /// the same text.
        /// </summary>
        protected const string K_ROOT_NODE = "UCPTS";

        /// <summary>
        /// Group element names used by both build methods: _5 holds SNVT-scope CPs and _6 holds
        /// Configuration-scope CPs.
        /// </summary>
        protected const string XML_SCOPE_5 = "_5";
        protected const string XML_SCOPE_6 = "_6";
        /// <summary>
        /// Prefix for each CP element, followed by the CP's ResourceIndex, so ResourceIndex 12
        /// gives UCPT_12; equal ResourceIndex values produce sibling elements with the same name.
        /// </summary>
        protected const string XML_UCPT = "UCPT_";
        protected const string XML_NAME = "Name";
        protected const string XML_SNVT_TYPE = "SNVTType";
        protected const string XML_DEFAULT = "Default";

        protected const string XML_UCPTS = "UCPTS";

        /// <summary>
        /// Profile whose CPItems are written; it is passed, together with the measure system, to a
        /// new LONProfileHelper in each build method.
        /// </summary>
        JALBERIO.Common.Network.LON.ILONProfile m_oLONProfile;
        JALBERIO.Common.UoM.eMeasureSystem m_eMeasureSystem;

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="oLONProfile"></param>
        /// <param name="MeasureSystem"></param>
        public UCPTsBuilder(JALBERIO.Common.Network.LON.ILONProfile oLONProfile, JALBERIO.Common.UoM.eMeasureSystem MeasureSystem)
        {
            m_oLONProfile = oLONProfile;
            m_eMeasureSystem = MeasureSystem;
        }

        public XmlDocument BuildXmlDoc()
        {
            // Each flag makes sure its scope element and ProgramID child are created once, on the
            // first CP of that scope, so a profile with no CP of a scope gets no element for it.
            bool bScope5HasItems = false;
            bool bScope6HasItems = false;

            XmlNode oSope5RootNode = null;
            XmlNode oSope6RootNode = null;
            XmlNode oUCPTsNode = null;
            XmlNode oUCPTNode = null;
            XmlNode oValueNode = null;

            XmlDocument oXMLDoc = new XmlDocument();
            XmlNode rootNode = XmlUtility.AddRoot(oXMLDoc, K_ROOT_NODE);

            // Called before the loop because the UCPT_ element names read each CP's ResourceIndex.
            LONProfileHelper lonprofile = new LONProfileHelper(m_oLONProfile, m_eMeasureSystem);
            lonprofile.AssignResourceIndex();


            foreach (JALBERIO.Common.Network.LON.ILONNetworkCP oLONItem in m_oLONProfile.CPItems)
            {
                //Skip Tuning Parameter CPs
                if (oLONItem is JALBERIO.Common.Network.LON.ILONTuningCP) { continue; }

                //
                //Write out CPs
                //
                switch (oLONItem.Scope)
                {
                    case JALBERIO.Common.Network.LON.eLONScopeCP.SNVT:
                        // 
                        //write out root odes		 
                        if (!bScope5HasItems)
                        {
                            oSope5RootNode = XmlUtility.AddNode(oXMLDoc, rootNode, XML_SCOPE_5);
                            // oUCPTsNode is shared by both scopes. It is repointed to this scope's
                            // ProgramID node for every item, so SNVT and Configuration items
                            // interleaved in CPItems each land under their own scope.
                            oUCPTsNode = XmlUtility.AddNode(oXMLDoc, oSope5RootNode, "_" + m_oLONProfile.ProgramID.ToString());
                            bScope5HasItems = true;
                        }
                        oUCPTsNode = oSope5RootNode.FirstChild;

                        // Each SNVT-scope CP becomes a new UCPT_ element under the ProgramID
                        // child, in CPItems order.
                        oUCPTNode = XmlUtility.AddNode(oXMLDoc, oUCPTsNode, XML_UCPT + oLONItem.ResourceIndex.ToString());

                        oValueNode = XmlUtility.AddNode(oXMLDoc, oUCPTNode, XML_NAME);
                        oValueNode.InnerText = oLONItem.Name;

                        oValueNode = XmlUtility.AddNode(oXMLDoc, oUCPTNode, XML_SNVT_TYPE);
                        oValueNode.InnerText = oLONItem.Type.NumericID.ToString();

                        oValueNode = XmlUtility.AddNode(oXMLDoc, oUCPTNode, XML_DEFAULT);
                        // Default is always written as "0"; the CP's own value is not read.
                        oValueNode.InnerText = "0";

                        break;

                    // Same steps as the SNVT case, but the elements go under the _6 group.
                    case JALBERIO.Common.Network.LON.eLONScopeCP.Configuration:
                        //write out root odes
                        if (!bScope6HasItems)
                        {
                            oSope6RootNode = XmlUtility.AddNode(oXMLDoc, rootNode, XML_SCOPE_6);
                            oUCPTsNode = XmlUtility.AddNode(oXMLDoc, oSope6RootNode, "_" + m_oLONProfile.ProgramID.ToString());
                            bScope6HasItems = true;
                        }
                        oUCPTsNode = oSope6RootNode.FirstChild;

                        oUCPTNode = XmlUtility.AddNode(oXMLDoc, oUCPTsNode, XML_UCPT + oLONItem.ResourceIndex.ToString());

                        oValueNode = XmlUtility.AddNode(oXMLDoc, oUCPTNode, XML_NAME);
                        oValueNode.InnerText = oLONItem.Name;

                        oValueNode = XmlUtility.AddNode(oXMLDoc, oUCPTNode, XML_SNVT_TYPE);
                        oValueNode.InnerText = oLONItem.Type.NumericID.ToString();

                        oValueNode = XmlUtility.AddNode(oXMLDoc, oUCPTNode, XML_DEFAULT);
                        oValueNode.InnerText = "0";

                        break;
                }
            }

            // When the profile has no SNVT or Configuration CPs, nothing is added below the root.
            return oXMLDoc;
        }


        /// <summary>
        /// This method is used by the LON Profile Editor to save the Profile Resource files replicating
        /// the exact format that was used by the FX.Common.Tools UCPT Worksheet.  This will ensure
        /// customer code backward compatibility.
        /// </summary>
        /// <param name="fileName">Name of the file to save</param>
        public void SaveBackwardCompatibility(string fileName)
        {
            // Resource indexes are assigned here as well, because this method can run without
            // BuildXmlDoc and the UCPT_ names depend on them.
            LONProfileHelper lonprofile = new LONProfileHelper(m_oLONProfile, m_eMeasureSystem);
            lonprofile.AssignResourceIndex();

            bool bScope5HasItems = false;
            bool bScope6HasItems = false;

            XmlDocument xmlDoc = new XmlDocument();

            //  Build the XML Header
            XmlElement e1 = (XmlElement)xmlDoc.CreateNode(XmlNodeType.Element, XML_UCPTS, "");

            XmlElement scope5Root = null;
            XmlElement scope6Root = null;

            XmlElement x2 = null;
            XmlElement x3 = null;
            XmlElement x4 = null;
            XmlElement x5 = null;

            //Loop through all CP Items and add any that are user visible.
            for (int i = 0; i < m_oLONProfile.CPItems.Count; i++)
            {                
                //
                //Ignore Tuning Parameters
                //
                if (m_oLONProfile.CPItems[i] is LONNetworkTuningCP) { continue; }

                // Items reaching this switch are cast to LONNetworkCP below, so every SNVT or
                // Configuration CP must be of that class or the cast throws InvalidCastException.
                switch (m_oLONProfile.CPItems[i].Scope)
                {
                    // For SNVT-scope CPs, the item's SelfDocumentation is overwritten with
                    // LONProfileHelper.BuildSelfDocumentation before its element is written, so
                    // saving also changes the profile in memory.
                    case JALBERIO.Common.Network.LON.eLONScopeCP.SNVT:
                        if (!bScope5HasItems)
                        {
                            scope5Root = (XmlElement)xmlDoc.CreateNode(XmlNodeType.Element, XML_SCOPE_5, "");
                            scope5Root = (XmlElement)e1.AppendChild(scope5Root);
                            // scope5Root is reassigned to the ProgramID child, so the UCPT_
                            // elements appended below land under _5/_ProgramID rather than
                            // directly under _5.
                            scope5Root = (XmlElement)scope5Root.AppendChild(
                                    (XmlElement)xmlDoc.CreateNode(XmlNodeType.Element, "_" + m_oLONProfile.ProgramID.ToString(), ""));
                            bScope5HasItems = true;
                        }

                        ((LONNetworkCP)m_oLONProfile.CPItems[i]).SelfDocumentation = lonprofile.BuildSelfDocumentation((JALBERIO.Common.Network.LON.ILONNetworkCP)((LONNetworkCP)m_oLONProfile.CPItems[i]));

                        x2 = (XmlElement)xmlDoc.CreateNode(XmlNodeType.Element, XML_UCPT + ((LONNetworkCP)m_oLONProfile.CPItems[i]).ResourceIndex, "");
                        scope5Root.AppendChild(x2);

                        x3 = (XmlElement)xmlDoc.CreateNode(XmlNodeType.Element, XML_NAME, "");
                        x3.InnerText = m_oLONProfile.CPItems[i].Name;

                        x4 = (XmlElement)xmlDoc.CreateNode(XmlNodeType.Element, XML_SNVT_TYPE, "");
                        x4.InnerText = Convert.ToString(m_oLONProfile.CPItems[i].Type.NumericID);

                        x5 = (XmlElement)xmlDoc.CreateNode(XmlNodeType.Element, XML_DEFAULT, "");
                        x5.InnerText = "0";

                        // Children are appended in the order Name, SNVTType, Default, matching
                        // BuildXmlDoc.
                        x2.AppendChild(x3);
                        x2.AppendChild(x4);
                        x2.AppendChild(x5);
                        break;

                    case JALBERIO.Common.Network.LON.eLONScopeCP.Configuration:
                        if (!bScope6HasItems)
                        {
                            scope6Root = (XmlElement)xmlDoc.CreateNode(XmlNodeType.Element, XML_SCOPE_6, "");
                            scope6Root = (XmlElement)e1.AppendChild(scope6Root);
                            // As in the SNVT case, scope6Root ends up pointing at the ProgramID
                            // child; Configuration-scope CPs keep their existing
                            // SelfDocumentation.
                            scope6Root = (XmlElement)scope6Root.AppendChild(
                                    (XmlElement)xmlDoc.CreateNode(XmlNodeType.Element, "_" + m_oLONProfile.ProgramID.ToString(), ""));
                            bScope6HasItems = true;
                        }

                        x2 = (XmlElement)xmlDoc.CreateNode(XmlNodeType.Element, XML_UCPT + ((LONNetworkCP)m_oLONProfile.CPItems[i]).ResourceIndex, "");
                        scope6Root.AppendChild(x2);

                        x3 = (XmlElement)xmlDoc.CreateNode(XmlNodeType.Element, XML_NAME, "");
                        x3.InnerText = m_oLONProfile.CPItems[i].Name;

                        x4 = (XmlElement)xmlDoc.CreateNode(XmlNodeType.Element, XML_SNVT_TYPE, "");
                        x4.InnerText = Convert.ToString(m_oLONProfile.CPItems[i].Type.NumericID);

                        x5 = (XmlElement)xmlDoc.CreateNode(XmlNodeType.Element, XML_DEFAULT, "");
                        x5.InnerText = "0";

                        x2.AppendChild(x3);
                        x2.AppendChild(x4);
                        x2.AppendChild(x5);
                        break;
                }
            }

            // e1 is attached only after the loop, so a profile with no matching CPs saves a file
            // holding just an empty UCPTS element; Save replaces any existing file of that name.
            xmlDoc.AppendChild(e1);
            xmlDoc.Save(fileName);
        }

    }
}
