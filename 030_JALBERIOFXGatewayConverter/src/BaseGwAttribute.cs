/*
 * Common base for gateway attributes. It reads the mode, item type, attribute number, enable flag
 * and an optional value from an attribute's XML node, and tracks how the attribute is bound.
 * Subclasses must set the short name, from which Key is derived, and must supply the attribute
 * number through GetAttributeNumber. The bind and enable flags can only be switched on, so once
 * set they stay true for the life of the object.
 */
namespace JALBERIO.FX.GatewayConverter
{
    using System;
    using System.Xml;

    internal abstract class BaseGwAttribute : IGwAttribute
    {
        # region Data members

        // Constructor:
        // ===========
        protected BaseGwAttribute(XmlNode oXmlNode, IGwPoint oGwPoint)
        {
            m_oGwPoint = oGwPoint;

            // The Mode, ItemType, AttributeNumber and Enable child elements are required. Mode and
            // ItemType must parse as integers, or int.Parse throws.
            m_nMode = int.Parse(oXmlNode.SelectSingleNode("Mode").InnerText);

            m_nItemType = int.Parse(oXmlNode.SelectSingleNode("ItemType").InnerText);

            m_strAttributeNumber = oXmlNode.SelectSingleNode("AttributeNumber").InnerText;

            // Only the exact text 1 enables the attribute. Any other text, such as true, leaves it
            // disabled.
            m_bEnabled = (oXmlNode.SelectSingleNode("Enable").InnerText == "1");

            // Value is optional. When it is absent the field stays null, which HasValue uses to
            // tell a missing value from an empty one.
            XmlNode oXmlNodeValue = oXmlNode.SelectSingleNode("Value");
            if(oXmlNodeValue != null)
                m_strValue = oXmlNodeValue.InnerText;
        }

        // Abstract method:
        // ----------------
        protected abstract string GetAttributeNumber();

        # endregion

        # region Overriden Methods
        // ToString:
        // ========
        public override string ToString()
        {
            return m_strShortName;
        }

        # endregion

        #region IGwAttribute Members

        // Data members:
        // ============
        protected IGwPoint m_oGwPoint = null;
        /// <summary>
        /// Set only by subclasses, and both Key and ToString rely on it.
        /// </summary>
        protected string m_strShortName = null;
        int m_nItemType = -1;
        protected string m_strAttributeNumber = null;
        protected int m_nMode = -1;
        protected bool m_bBindAsInput = false;
        protected bool m_bBindAsOutput = false;
        protected bool m_bBindAsAttribute = false;
        protected bool m_bEnabled = false;
        string m_strValue = null;

        // AttributeNumber:
        // ===============
        public string AttributeNumber
        {
            get 
            { 
                return GetAttributeNumber(); 
            }
        }

        // Name:
        // ====
        public string ShortName
        {
            get
            {
                return m_strShortName;
            }
        }

        // BindAsInput:
        // ===========
        public bool BindAsInput
        {
            get
            {
                return m_bBindAsInput;
            }
            // Assigning false is ignored, so once an attribute is bound as input it cannot be
            // unbound. The same holds for the other bind flags and for Enabled.
            set
            {
                if (value)
                {
                    m_bBindAsInput = value;
                }
            }
        }

        // BindAsOutput:
        // ============
        public bool BindAsOutput
        {
            get
            {
                return m_bBindAsOutput;
            }
            set
            {
                if (value)
                {
                    m_bBindAsOutput = value;
                }
            }
        }

        // BindAsAttribute:
        // ===============
        public bool BindAsAttribute
        {
            get
            {
                return m_bBindAsAttribute;
            }
            set
            {
                if (value)
                {
                    m_bBindAsAttribute = value;
                }
            }
        }

        // Key:
        // ===
        public string Key
        {
            // Upper-cased so that keys match whatever the case of the source name.
            get { return m_strShortName.ToUpper(); }
        }

        // ItemType:
        // ========
        public int ItemType
        {
            get { return m_nItemType;}
        }

        // Mode:
        // =====
        public int Mode
        {
            get { return m_nMode; }
        }

        // Equals:
        // ======
        public bool Equals(IGwAttribute oGwAttribute)
        {
            // Mode, value, the enable flag and the bind flags play no part in equality. An
            // attribute whose key, item type and attribute number all match counts as equal.
            if (oGwAttribute == null)
                return false;
            else
                return (oGwAttribute.Key == this.Key &&
                        oGwAttribute.ItemType == this.ItemType &&
                        oGwAttribute.AttributeNumber == this.GetAttributeNumber());
        }

        // Enabled:
        // =======
        public bool Enabled
        {
            set
            {
                if (value)
                {
                    m_bEnabled = value;
                }
            }
            get
            {
                return m_bEnabled;
            }
        }

        // IsBound:
        // =======
        public bool IsBound
        {
            get
            {
                // True when any one of the three bind flags is set.
                return (BindAsInput 
                    || BindAsOutput
                    || BindAsAttribute);
            }
        }

        // GwPoint:
        // =======
        public IGwPoint GwPoint
        {
            get
            {
                return m_oGwPoint;
            }
        }

        // Value:
        // =====
        public string Value
        {
            get
            {
                return m_strValue;
            }
        }

        // HasValue:
        // ========
        public bool HasValue
        {
            get
            {
                return (m_strValue != null);
            }
        }

        #endregion
    }
}
