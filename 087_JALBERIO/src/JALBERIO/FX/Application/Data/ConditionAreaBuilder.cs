/*
 * Turns a Conditions XML element into a condition container and back. Build reads each Condition
 * child into an ICondition made by ConditionFactory: it copies the name, description, expression
 * text and related element keys, then resolves the keys named in the expression against the
 * network profile's items. Save writes the same shape into a new document and returns its root.
 * Variables are never written; Build recomputes them from the expression, so only the expression
 * and the keys carry them through a round trip.
 */
using System.Collections.Generic;
using System.Xml;
using JALBERIO.Common.Conditions;
using JALBERIO.Common.Items;
using JALBERIO.Common.Network;

namespace JALBERIO.FX.Application.Data
{
    /// <summary>
    /// Reads and writes the condition area the host exchanges with the conditions editor.
    /// </summary>
    public interface IConditionAreaBuilder
    {
        /// <summary>
        /// Build needs the profile because each condition's variables are looked up among the
        /// profile's network items, not read from the XML.
        /// </summary>
        IConditionContainer Build(XmlElement conditionsElement, INetworkProfile networkProfile);

        /// <summary>
        /// The returned element belongs to a document that Save creates itself.
        /// </summary>
        XmlElement Save(IConditionContainer conditionArea);
    }

    /// <summary>
    /// The condition area XML, as the application file holds it (049 ContidionsParserV5): a Conditions
    /// element with one Condition (Name, Description) per condition, its Expression written with the
    /// keys of its network items and the keys of its related elements under RelatedElements.
    /// </summary>
    public class ConditionAreaBuilder : IConditionAreaBuilder
    {
        /// <summary>
        /// These names are used by both Build and Save, so a change here changes the format that is
        /// read and the format that is written.
        /// </summary>
        private const string XML_CONDITIONS = "Conditions";
        private const string XML_CONDITION = "Condition";
        private const string XML_ATTR_NAME = "Name";
        private const string XML_ATTR_DESCRIPTION = "Description";
        private const string XML_EXPRESSION = "Expression";
        private const string XML_RELATED_ELEMENTS = "RelatedElements";
        private const string XML_RELATED_ELEMENT = "Element";
        private const string XML_ATTR_KEY = "Key";

        /// <summary>
        /// The variables of each condition are the profile's items whose keys its expression names.
        /// </summary>
        public IConditionContainer Build(XmlElement conditionsElement, INetworkProfile networkProfile)
        {
            // One evaluator serves all conditions. It is used only to pull variable keys out of
            // expression text.
            ConditionFactory factory = new ConditionFactory();
            IConditionEvaluator evaluator = factory.CreateEvaluator();
            IConditionContainer area = factory.CreateConditionContainer();

            // The relative path selects only direct Condition children. An element with none
            // yields an empty container.
            foreach (XmlElement condElem in conditionsElement.SelectNodes(XML_CONDITION))
            {
                // GetAttribute returns an empty string for a missing attribute, so a Condition
                // without Name or Description gets empty text, not null.
                ICondition condition = factory.CreateCondition(condElem.GetAttribute(XML_ATTR_NAME));
                condition.Description = condElem.GetAttribute(XML_ATTR_DESCRIPTION);
                XmlNode expression = condElem.SelectSingleNode(XML_EXPRESSION);
                // A missing Expression element gives an empty expression instead of null before
                // the key extraction below.
                condition.Expression = expression != null ? expression.InnerText : string.Empty;

                IList<string> keys = new List<string>();
                // Keys keep the order of the Element nodes, and duplicates are kept as they are.
                foreach (XmlElement related in condElem.SelectNodes(XML_RELATED_ELEMENTS + "/" + XML_RELATED_ELEMENT))
                    keys.Add(related.GetAttribute(XML_ATTR_KEY));
                condition.LinkedElementKeys = keys;

                List<INetworkItem> variables = new List<INetworkItem>();
                // A key with no matching profile item is skipped without error. For example, an
                // expression naming keys A and B, where the profile holds only A, gives one
                // variable.
                foreach (string key in evaluator.ExtractVariableKeys(condition.Expression))
                {
                    // Find returns the first item whose key matches.
                    INetworkItem item = networkProfile.NetworkItems.Find(p => p.Key == key);
                    if (item != null)
                        variables.Add(item);
                }
                condition.Variables = variables;

                // Conditions are added in document order.
                area.Conditions.Add(condition);
            }
            return area;
        }

        public XmlElement Save(IConditionContainer conditionArea)
        {
            // Each call builds a fresh document, so earlier results are not changed.
            XmlDocument doc = new XmlDocument();
            XmlElement root = doc.CreateElement(XML_CONDITIONS);
            doc.AppendChild(root);

            foreach (ICondition condition in conditionArea.Conditions)
            {
                XmlElement condElem = doc.CreateElement(XML_CONDITION);
                condElem.SetAttribute(XML_ATTR_NAME, condition.Name);
                condElem.SetAttribute(XML_ATTR_DESCRIPTION, condition.Description);
                XmlElement expression = doc.CreateElement(XML_EXPRESSION);
                expression.InnerText = condition.Expression;
                condElem.AppendChild(expression);

                // RelatedElements is written even when the key list is null or empty. Build then
                // reads it back as an empty key list.
                XmlElement related = doc.CreateElement(XML_RELATED_ELEMENTS);
                if (condition.LinkedElementKeys != null)
                {
                    foreach (string key in condition.LinkedElementKeys)
                    {
                        XmlElement element = doc.CreateElement(XML_RELATED_ELEMENT);
                        element.SetAttribute(XML_ATTR_KEY, key);
                        related.AppendChild(element);
                    }
                }
                condElem.AppendChild(related);
                root.AppendChild(condElem);
            }
            // The root element is returned, not the document.
            return root;
        }
    }
}
