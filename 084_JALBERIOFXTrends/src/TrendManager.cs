using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;
using JALBERIO.FX.Types;
using JALBERIO.Common.Utilities;
using JALBERIO.Common.Trends;

namespace JALBERIO.FX.Trends
{
    // Older copies of JALBERIO.Common.Trends.eTrendMode and eTriggerConditionType, which ITrend and
    // ITriggerCondition use; they stay out of the build.
#if OBSOLETE_TREND_ENUMS
    /// <summary>
    /// The numeric values are written to and read from XML, so they must not be renumbered.
    /// </summary>
    [Obsolete("Use Jalberio.Common.Trends.TrendModes")]
    public enum eTrendMode
    {
        [EnumAttribute("Periodic sample")]
        Periodic_Sample = 0,
        [EnumAttribute("On change")]
        On_Change = 1,
    }

    /// <summary>
    /// Stored in XML as the integer value; the attribute text gives the comparison operator shown
    /// to users.
    /// </summary>
    public enum eTriggerConditionType
    {
        [EnumAttribute("<>")]
        Different = 0,
        [EnumAttribute("=")]
        Equal = 1,
        [EnumAttribute(">")]
        High = 2,
        [EnumAttribute("<")]
        Low = 3,
    }
#endif

    /// <summary>
    /// Stores only Trend items through Add; the indexer casts back and throws InvalidCastException
    /// if anything else got into InnerList.
    /// </summary>
    [Serializable]
    public class TrendsCollection : System.Collections.CollectionBase
    {
        public void Add(Trend trend)
        {
            this.InnerList.Add(trend);
        }

        public void Remove(Trend trend)
        {
            this.InnerList.Remove(trend);
        }

        public Trend this[int index]
        {
            get
            {
                return (Trend)this.InnerList[index];
            }
        }
    }

    /// <summary>
    /// Subclasses read one of two XML layouts; saving always writes the attribute-based layout.
    /// </summary>
    public abstract class TrendManager
    {
        protected const string XML_ELEM_TRENDS_AREA = "Trends_Area";
        protected const string XML_ELEM_TRENDS = "Trends";
        protected const string XML_ELEM_TREND = "Trend";
        protected const string XML_ELEM_START_CONDITION = "StartCondition";
        protected const string XML_ELEM_STOP_CONDITION = "StopCondition";
        private const string XML_ELEM_TREND_PARAMETERS = "TrendParameters";
        
        
        protected const string XML_ATTR_ITEM_KEY = "ItemKey";
        protected const string XML_ATTR_DISPLAY_NAME = "DisplayName";
        protected const string XML_ATTR_TREND_MODE = "TrendMode";
        protected const string XML_ATTR_SAMPLE_PERIOD = "SamplePeriod";
        protected const string XML_ATTR_UNIT_CONV_ID = "UnitConvID";
        protected const string XML_ATTR_TREND_UoM = "TrendUoM";
        protected const string XML_ATTR_TRIGGER_TYPE = "TriggerType";
        protected const string XML_ATTR_VALUE = "Value";

        public abstract TrendsCollection Build(XmlElement el);
        public static string CalculateParameterReference(int index)
        {
            int startVal = 55808;
            // Adds the index to 0xDA00 and formats as at least four upper-case hex digits, e.g.
            // index 0 gives "DA00" and index 26 gives "DA1A". The checked addition throws
            // OverflowException instead of wrapping near int.MaxValue.
            return checked(startVal + index).ToString("X4");
        }
        public Parameters BuildTrendsParameters(XmlElement trendSettings, TypeBuilderEx typeBuilder)
        {
            ParameterBuilder pBuilder = new ParameterBuilder(typeBuilder);
            // The format string has no placeholders, so this selects the direct child named
            // TrendParameters; if it is absent, null is passed to BuildParameters.
            XmlNode parametersNode = trendSettings.SelectSingleNode(string.Format(XML_ELEM_TREND_PARAMETERS));
            Parameters parameters = pBuilder.BuildParameters(parametersNode);
            return parameters;
        }
        /// <summary>
        /// Wraps the Trends element in a Trends_Area element carrying the unit of measure; the
        /// returned node is created by xmldoc but not attached to it.
        /// </summary>
        public XmlNode SaveTrends(XmlDocument xmldoc,
            TrendsCollection trends, string trendUoM)
        {
            XmlNode node;

            XmlAttribute trendUoMAtr = xmldoc.CreateAttribute(XML_ATTR_TREND_UoM);
            trendUoMAtr.Value = trendUoM;

            node = xmldoc.CreateNode(XmlNodeType.Element, XML_ELEM_TRENDS_AREA,
                "");

            node.Attributes.Append(trendUoMAtr);
            node.AppendChild(this.Save(xmldoc, trends));

            return node;
        }
        private XmlNode Save(
          XmlDocument xmldoc,
          TrendsCollection trends
        )
        {
           XmlNode trndsNode = xmldoc.CreateNode(XmlNodeType.Element, XML_ELEM_TRENDS, "");
            

          foreach (Trend trd in trends)
          {
                // Attribute names match the XML_ATTR constants read by TrendMngrAttrBase, so saved
                // output reloads through the attribute-based layout, not the element-based one.
                string[] sAttr = { "ItemKey="+trd.Key, "DisplayName="+trd.DisplayName,
                    "TrendMode="+checked((short)trd.Mode).ToString(),
                    "SamplePeriod="+trd.SamplePeriod.ToString()
                };
                XmlNode trdNode = XMLUtility.AddNode(xmldoc, trndsNode, XML_ELEM_TREND, null, sAttr);

                // Conditions are optional; a null condition writes no element, and reading it back
                // yields null again.
                if (trd.StartCondition != null)
                    this.pSaveCondition(trd.StartCondition, xmldoc, trdNode, XML_ELEM_START_CONDITION);
                if (trd.StopCondition != null)
                    this.pSaveCondition(trd.StopCondition, xmldoc, trdNode, XML_ELEM_STOP_CONDITION);            
          }

          return trndsNode;
        }
        private void pSaveCondition(ITriggerCondition condition, XmlDocument xmldoc, XmlNode fatherNode, string nodeName)
        {
                // Condition attributes use the same names pBuildCondition in TrendMngrAttrBase
                // looks for.
                string[] sAttr = { "ItemKey="+condition.LinkedItemKey, 
                    "TriggerType=" + checked((short)condition.TriggerConditionType).ToString(),
                    "Value="+condition.ValueAsByte.ToString()
                };

                XMLUtility.AddNode(xmldoc, fatherNode, nodeName, null, sAttr);
        }


    }
    public class TrendMngrAttrBase : TrendManager
    {
        private const string XML_ELEM_TREND_EVENT = "TrendEvents";
        private const string XML_ELEM_PRIORITIES = "Priorities";

        public override TrendsCollection Build(XmlElement el)
        {
            // Returns null rather than an empty collection when el has no Trends child.
            XmlElement trendsElem = (XmlElement)el.SelectSingleNode(XML_ELEM_TRENDS);

            TrendsCollection trends = this.pBuildTrends(trendsElem);

            return trends;
        }
        private TrendsCollection pBuildTrends(XmlElement trendsEl)
        {
            // A missing Trends element gives null, while an empty one gives an empty collection.
            if (trendsEl == null) return null;

            TrendsCollection tc = new TrendsCollection();

            int sperd = 0;
            eTrendMode mode = (eTrendMode)0;
            string disp = null;

            // Display name, mode and period are declared outside the loop and never reset, so a
            // trend lacking one of those attributes keeps the value read for the previous trend.
            // Key and conditions are reset for each trend.
            TriggerCondition startCnd = null,
                stopCnd = null;

            foreach (XmlNode n in trendsEl.ChildNodes)
            {
                // Comments are skipped; every other child is treated as a trend element.
                if (n.NodeType == XmlNodeType.Comment)
                    continue;

                // Conditions are cleared so a trend without StartCondition or StopCondition gets
                // null rather than the previous trend's condition.
                startCnd = stopCnd = null;

                string key = null;
                foreach (XmlAttribute att in n.Attributes)
                {
                    string attName = att.Name;

                    if (attName == XML_ATTR_ITEM_KEY)
                        key = att.Value;
                    else if (attName == XML_ATTR_DISPLAY_NAME)
                        disp = att.Value;
                    else if (attName == XML_ATTR_TREND_MODE)
                        mode = (eTrendMode)Convert.ToInt32(att.Value);
                    else if (attName == XML_ATTR_SAMPLE_PERIOD)
                        sperd = Convert.ToInt32(att.Value);
                }

                foreach (XmlNode cNode in n.ChildNodes)
                {
                    string cnName = cNode.Name;

                    if (cnName == XML_ELEM_START_CONDITION)
                        startCnd = this.pBuildCondition(cNode);
                    else if (cnName == XML_ELEM_STOP_CONDITION)
                        stopCnd = this.pBuildCondition(cNode);
                }

                Trend trd = new Trend(disp, mode, sperd);
                trd.Key = key;
                trd.StartCondition = startCnd;
                trd.StopCondition = stopCnd;

                tc.Add(trd);
            }

            return tc;
        }
        private TriggerCondition pBuildCondition(XmlNode conditionNode)
        {            
            byte bVal = 0;
            eTriggerConditionType tc = (eTriggerConditionType)0;
            string key = null;
            foreach (XmlAttribute att in conditionNode.Attributes)
            {
                string attName = att.Name;

                if (attName == XML_ATTR_ITEM_KEY)
                    key = att.Value;                
                else if (attName == XML_ATTR_TRIGGER_TYPE)
                    tc = (eTriggerConditionType)Convert.ToInt32(att.Value);
                else if (attName == XML_ATTR_VALUE)
                    bVal = Convert.ToByte(att.Value);
            }

            TriggerCondition tCnd =  new TriggerCondition(key, tc,bVal);

            return tCnd;
        }
    }
    public class TrendMngrNodeBase : TrendManager
    {
        private const string XML_ELEM_TREND_EVENT = "TrendEvents";
        private const string XML_ELEM_PRIORITIES = "Priorities";
        private const string XML_ELEM_ITEM_KEY = "ItemKey";
        private const string XML_ELEM_DISPLAY_TEXT = "DisplayText";
        private const string XML_ELEM_TREND_TYPE = "TrendType";
        private const string XML_ELEM_SAMPLE_PERIOD = "SamplePeriod";
        private const string XML_ELEM_UNIT_CONV_ID = "UnitConvID";
        private const string XML_ELEM_TRIGGER_TYPE = "TriggerType";
        private const string XML_ELEM_VALUE = "Value";

        public override TrendsCollection Build(XmlElement el)
        {
            XmlElement trendsElem = (XmlElement)el.SelectSingleNode(XML_ELEM_TRENDS);

            TrendsCollection trends = this.pBuildTrends(trendsElem);

            return trends;
        }
        private TrendsCollection pBuildTrends(XmlElement trendsEl)
        {
            if (trendsEl == null) return null;

            TrendsCollection tc = new TrendsCollection();

            // As in the attribute layout, these values carry over to the next trend when its
            // element omits them; key and conditions do not.
            int sperd = 0;
            eTrendMode mode = (eTrendMode)0;
            string disp = null;

            TriggerCondition startCnd = null,
                stopCnd = null;

            foreach (XmlNode n in trendsEl.ChildNodes)
            {
                if (n.NodeType == XmlNodeType.Comment)
                    continue;

                startCnd = stopCnd = null;

                string key = null;
                foreach (XmlNode cNode in n.ChildNodes)
                {   
                    // Comments inside a trend are skipped so they are not read as settings.
                    if (cNode.NodeType == XmlNodeType.Comment)
                        continue;

                    string cnName = cNode.Name;

                    if (cnName == XML_ELEM_ITEM_KEY)
                        key = cNode.FirstChild.Value;
                    else if (cnName == XML_ELEM_DISPLAY_TEXT)
                        disp = cNode.FirstChild.Value;
                    else if (cnName == XML_ELEM_TREND_TYPE)
                        mode = (eTrendMode)Convert.ToInt32(cNode.FirstChild.Value);
                    else if (cnName == XML_ELEM_SAMPLE_PERIOD)
                        sperd = Convert.ToInt32(cNode.FirstChild.Value);
                    else if (cnName == XML_ELEM_START_CONDITION)
                        startCnd = this.pBuildCondition(cNode);
                    else if (cnName == XML_ELEM_STOP_CONDITION)
                        stopCnd = this.pBuildCondition(cNode);
                }

                Trend trd = new Trend(disp, mode, sperd);
                trd.Key = key;
                trd.StartCondition = startCnd;
                trd.StopCondition = stopCnd;

                tc.Add(trd);
            }

            return tc;
        }
        private TriggerCondition pBuildCondition(XmlNode conditionNode)
        {
            byte bVal = 0;
            eTriggerConditionType tc = (eTriggerConditionType)0;
            string key = null;

            foreach (XmlNode cNode in conditionNode.ChildNodes)
            {
                if (cNode.NodeType == XmlNodeType.Comment)
                    continue;

                string cnName = cNode.Name;

                if (cnName == XML_ELEM_ITEM_KEY)
                    key = cNode.FirstChild.Value;
                else if (cnName == XML_ELEM_TRIGGER_TYPE)
                    tc = (eTriggerConditionType)Convert.ToInt32(cNode.FirstChild.Value);
                else if (cnName == XML_ELEM_VALUE)
                    bVal = Convert.ToByte(cNode.FirstChild.Value);
            }

            TriggerCondition tCnd = new TriggerCondition(key, tc, bVal);

            return tCnd;
        }
    }
}
