/*
 * Collects the item names of one gateway object from its XML node into three ordered lists:
 * inputs, outputs and attributes. Each item keeps its position in its list as an index. Lookups by
 * name ignore case and treat "Enable" as "Disable". Outputs also carry a displayable flag, set
 * when the output node has an IsDisplayable child.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;
using JALBERIO.FX.UI.Gateway;

namespace JALBERIO.FX.GatewayConverter
{
    class AppObjectProfile
    {
        private List<ObjectItem> m_oListInputs = new List<ObjectItem>();
        private List<ObjectItem> m_oListOutputs = new List<ObjectItem>();
        private List<ObjectItem> m_oListAttribs = new List<ObjectItem>();

        internal AppObjectProfile(XmlNode oXmlNodeGwObject)
        {
            // The "InReferences" section takes precedence, and "Inputs" is read only when it is
            // absent. With neither section, the input list stays empty.
            XmlNode inputsNode = oXmlNodeGwObject.SelectSingleNode("InReferences");
            if (inputsNode == null)
            {
                inputsNode = oXmlNodeGwObject.SelectSingleNode("Inputs");
            }
            if (inputsNode != null)
            {
                foreach (XmlNode inputNode in inputsNode.ChildNodes)
                {
                    // The index passed is the list count before the add, so items are numbered 0,
                    // 1, 2 in document order.
                    m_oListInputs.Add(new ObjectItem(inputNode.Name, m_oListInputs.Count));
                }
            }

            XmlNode outputsNode = oXmlNodeGwObject.SelectSingleNode("OutReferences");
            if (outputsNode == null)
            {
                outputsNode = oXmlNodeGwObject.SelectSingleNode("Outputs");
            }
            if (outputsNode != null)
            {
                foreach (XmlNode outputNode in outputsNode.ChildNodes)
                {
                    XmlNode IsDisplayableNode = outputNode.SelectSingleNode("IsDisplayable");
                    // Only the presence of the IsDisplayable child counts, so a child holding "0"
                    // still marks the output displayable.
                    bool isDisplayable = (IsDisplayableNode != null);

                    m_oListOutputs.Add(new ObjectItem(outputNode.Name, m_oListOutputs.Count, isDisplayable));
                }
            }

            XmlNode attributesNode = oXmlNodeGwObject.SelectSingleNode("Attributes");
            if (attributesNode != null)
            {
                foreach (XmlNode attributeNode in attributesNode.ChildNodes)
                {
                    m_oListAttribs.Add(new ObjectItem(attributeNode.Name, m_oListAttribs.Count));
                }
            }
        }

        private ObjectItem pFindItemByName(string strName, List<ObjectItem> oListObjectItems)
        {
            // A request for "Enable" in any list is answered with the item named "Disable".
            // Matching upper-cases both sides, and the first match wins. With no match the method
            // returns null, so callers must check for null.
            if (strName == "Enable")
                strName = "Disable";
            foreach (ObjectItem oOutput in oListObjectItems)
                if (oOutput.Name.ToUpper() == strName.ToUpper())
                {
                    return oOutput;
                }
            return null;
        }

        internal ObjectItem FindInput(string strName)
        {
            return pFindItemByName(strName, m_oListInputs);
        }

        internal ObjectItem FindOutput(string strName)
        {
            return pFindItemByName(strName, m_oListOutputs);
        }

        internal ObjectItem FindAttrib(string strName)
        {
            return pFindItemByName(strName, m_oListAttribs);
        }

        /// <summary>
        /// The index must lie between 0 and count minus 1. Any other index makes the List indexer
        /// throw ArgumentOutOfRangeException.
        /// </summary>
        internal string GetInputName(int nIndex)
        {
            return m_oListInputs[nIndex].Name;
        }

        internal string GetOutputName(int nIndex)
        {
            return m_oListOutputs[nIndex].Name;
        }

        internal string GetAttribName(int nIndex)
        {
            return m_oListAttribs[nIndex].Name;
        }

        /// <summary>
        /// Returns the live list rather than a copy.
        /// </summary>
        internal IEnumerable<ObjectItem> Attribs
        {
            get
            {
                return m_oListAttribs;
            }
        }

        internal IEnumerable<ObjectItem> Outputs
        {
            get
            {
                return m_oListOutputs;
            }
        }

        internal IEnumerable<ObjectItem> Inputs
        {
            get
            {
                return m_oListInputs;
            }
        }
    }
}
