/*
 * Loads and saves two plug-in settings in an appSettings-style XML file: the poll period in
 * milliseconds (default 5000) and a hidden-features switch. Load applies each key/value pair
 * through updateSetting. Save always writes a fresh document holding both settings, so a file
 * written by Save loads back to the same values. The Changed flag tracks edits made through the
 * properties since the last Save.
 */
using System;

using System.Xml;

namespace JALBERIO.PlugIns.LON.FXPlugIn
{
    public class PlugInSettings
    {
        private const int    DEFAULT_POLL_RATE_MS      = 5000;

        private const string NODE_CONFIGURATION        = "configuration";
        private const string NODE_APP_SETTINGS         = "appSettings";
        private const string NODE_SETTING              = "add";

        private const string ATTR_KEY                  = "key";
        private const string ATTR_VALUE                = "value";

        private const string SETTING_NAME_POLL_PERIOD        = "pollperiod";
        private const string SETTING_NAME_HIDDEN_FEATURES    = "enablehiddenfeatures";
        
        private int pollPeriodMS;
        /// <summary>
        /// Set by the PollPeriod and EnableHiddenFeatures setters and cleared only by Save. Load
        /// does not touch it.
        /// </summary>
        private bool bChanged;
        private bool bHiddenFeatures;

        public PlugInSettings()
        {
            bHiddenFeatures = false;
            pollPeriodMS    = DEFAULT_POLL_RATE_MS;
        }

        public void Load(string xmlFile)
        {
            XmlDocument doc = new XmlDocument();
            // With no resolver, external DTDs or entities referenced by the file are not fetched
            // while loading.
            doc.XmlResolver = null;
            doc.Load(xmlFile);
           
            // Every "add" element in the document is processed, whatever its parent. An element
            // lacking a key or value attribute makes the loop throw.
            XmlNodeList list = doc.GetElementsByTagName(NODE_SETTING);
            XmlAttribute attrKey, attrValue;
            
            foreach (XmlNode node in list)
            {
                attrKey   = node.Attributes[ATTR_KEY];
                attrValue = node.Attributes[ATTR_VALUE];
                updateSetting(attrKey.Value, attrValue.Value);
            }
        }

        public void Save(string xmlFile)
        {
            XmlDocument doc = new XmlDocument();

            // The written shape is configuration/appSettings with two add elements, keyed
            // "pollperiod" and "enablehiddenfeatures".
            XmlNode confRootNode    = doc.CreateElement(NODE_CONFIGURATION);
            doc.AppendChild(confRootNode);

            XmlNode appSettingsNode = doc.CreateElement(NODE_APP_SETTINGS);
            confRootNode.AppendChild(appSettingsNode);

            XmlNode pollPerSetNode = doc.CreateElement(NODE_SETTING);
            XmlAttribute pollPerSetNodeAttrKey   = (XmlAttribute)doc.CreateNode(XmlNodeType.Attribute, ATTR_KEY, null);
            pollPerSetNodeAttrKey.Value = SETTING_NAME_POLL_PERIOD;
            XmlAttribute pollPerSetNodeAttrValue = (XmlAttribute)doc.CreateNode(XmlNodeType.Attribute, ATTR_VALUE, null);
            pollPerSetNodeAttrValue.Value = pollPeriodMS.ToString();

            pollPerSetNode.Attributes.Append(pollPerSetNodeAttrKey);
            pollPerSetNode.Attributes.Append(pollPerSetNodeAttrValue);

            XmlNode hiddenFeatureNode = doc.CreateElement(NODE_SETTING);
            XmlAttribute hlnAttrKey = (XmlAttribute)doc.CreateNode(XmlNodeType.Attribute, ATTR_KEY, null);
            hlnAttrKey.Value        = SETTING_NAME_HIDDEN_FEATURES;
            XmlAttribute hlnAttrValue = (XmlAttribute)doc.CreateNode(XmlNodeType.Attribute, ATTR_VALUE, null);
            // The flag is stored as "1" or "0", which is the form updateSetting reads back.
            hlnAttrValue.Value        = bHiddenFeatures ? "1" : "0";

            hiddenFeatureNode.Attributes.Append(hlnAttrKey);
            hiddenFeatureNode.Attributes.Append(hlnAttrValue);


            appSettingsNode.AppendChild(pollPerSetNode);
            appSettingsNode.AppendChild(hiddenFeatureNode);

            doc.Save(xmlFile);

            bChanged = false;
        }

        public int PollPeriod
        {
            get { return pollPeriodMS; }
            set { bChanged = true;     pollPeriodMS = value;         }
        }

        public bool Changed 
        {
            get { return bChanged; }    
        }

        public bool EnableHiddenFeatures 
        {
            get { return bHiddenFeatures; }
            set { bHiddenFeatures = value; bChanged = true; }
        }

        private void updateSetting(string settingKey, string settingValue)
        {
            // Keys are lowercased before matching, so "PollPeriod" is accepted. An unknown key
            // throws, and a non-integer poll period makes Int32.Parse throw FormatException.
            switch (settingKey.ToLower())
            {
                case SETTING_NAME_POLL_PERIOD:       pollPeriodMS = Int32.Parse(settingValue);  break;
                // Only the exact text "1" turns the switch on. Any other value, including "true",
                // turns it off.
                case SETTING_NAME_HIDDEN_FEATURES:   bHiddenFeatures = settingValue.Equals("1") ? true : false;    break;
                default: throw new Exception("unexpected setting key");
            }
        }
    }
}
