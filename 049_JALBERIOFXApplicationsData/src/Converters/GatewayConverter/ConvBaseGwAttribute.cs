/*
 * Reads one gateway attribute definition from an XML node and exposes it through IConvGwAttribute.
 * The constructor takes Mode, ItemType, AttributeNumber, Enable and an optional Value. Derived
 * classes supply the attribute number used for comparison, and they also supply the short name
 * that Key and ToString rely on, since nothing here assigns it. The binding flags and Enabled can
 * only be switched on, so repeated calls during merging accumulate and never clear them. Two
 * attributes are equal when their upper-cased key, item type and derived attribute number all
 * match.
 */
using System;
using System.Xml;

using JALBERIO.Common.Items;
using JALBERIO.Common.Objects;
using JALBERIO.Utilities;


namespace JALBERIO.FX.Applications.Data.Converters.GatewayConverter
{
    internal abstract class ConvBaseGwAttribute : IConvGwAttribute
    {
        /// <summary>
        /// Point this attribute belongs to, handed in by the owner and returned unchanged by
        /// GwPoint.
        /// </summary>
        protected IConvGwPoint m_oGwPoint;
        /// <summary>
        /// Left unset here; a derived class must fill it before Key is read, because Key calls
        /// ToUpper on it.
        /// </summary>
        protected String m_strShortName;
        protected String m_strAttributeNumber;
        protected bool m_bBindAsInput = false;
        protected bool m_bBindAsOutput = false;
        protected bool m_bBindAsAttribute = false;
        protected bool m_bEnabled = false;
        private int m_nItemType = -1;
        protected int m_nMode = -1;
        private String m_strValue = null;

        protected abstract String GetAttributeNumber();

        /// <summary>
        /// Mode, ItemType, AttributeNumber and Enable must all be present, and Mode and ItemType
        /// must parse as int, otherwise construction throws. Value is optional: it stays null when
        /// its element is absent, so HasValue can tell a missing value from an empty one.
        /// </summary>
        protected ConvBaseGwAttribute(XmlNode oXmlNode, IConvGwPoint oGwPoint)
        {
            m_oGwPoint = oGwPoint;
            m_nMode = int.Parse(oXmlNode.SelectSingleNode("Mode").InnerText);
            m_nItemType = int.Parse(oXmlNode.SelectSingleNode("ItemType").InnerText);
            m_strAttributeNumber = oXmlNode.SelectSingleNode("AttributeNumber").InnerText;
            // Only the exact text "1" enables the attribute; "true", "01" or an empty element all
            // leave it disabled.
            m_bEnabled = (oXmlNode.SelectSingleNode("Enable").InnerText == "1");
            XmlNode oXmlNodeValue = oXmlNode.SelectSingleNode("Value");
            if (oXmlNodeValue != null)
                m_strValue = oXmlNodeValue.InnerText;
        }


        public override string ToString()
        {
            return m_strShortName;
        }

        #region IConvGwAttribute Members

        public String AttributeNumber
        {
            get { return GetAttributeNumber(); }
        }

        public String ShortName
        {
            get { return m_strShortName; }
        }

        /// <summary>
        /// The setters of BindAsInput, BindAsOutput, BindAsAttribute and Enabled store only true.
        /// Assigning false is ignored, so once a flag is raised it stays raised for the object's
        /// lifetime.
        /// </summary>
        public bool BindAsInput
        {
            get { return m_bBindAsInput; }
            set 
            {
                if (value) 
                    m_bBindAsInput = value;
            }
        }

        public bool BindAsOutput
        {
            get { return m_bBindAsOutput; }
            set
            {
                if (value)
                    m_bBindAsOutput = value;
            }
        }

        public bool BindAsAttribute
        {
            get { return m_bBindAsAttribute; }
            set
            {
                if (value)
                    m_bBindAsAttribute = value;
            }
        }


        /// <summary>
        /// Upper-casing makes keys case-insensitive: short names "Speed" and "SPEED" both give the
        /// key "SPEED".
        /// </summary>
        public String Key
        {
            get { return m_strShortName.ToUpper(); }
        }

        public int ItemType
        {
            get { return m_nItemType; }
        }

        public int Mode
        {
            get { return m_nMode; }
        }


        /// <summary>
        /// Compares through GetAttributeNumber() rather than the stored field, so a derived
        /// override decides which number counts. A null argument gives false rather than throwing.
        /// </summary>
        public bool Equals(IConvGwAttribute oGwAttribute)
        {
            if (oGwAttribute == null)
                return false;

            return (oGwAttribute.Key == this.Key &&
                    oGwAttribute.ItemType == this.ItemType &&
                    oGwAttribute.AttributeNumber == this.GetAttributeNumber());
        }

        public bool Enabled
        {
            get { return m_bEnabled; }
            set
            {
                if (value)
                    m_bEnabled = value;
            }
        }

        /// <summary>
        /// True as soon as any one of the three binding kinds has been set.
        /// </summary>
        public bool IsBound
        {
            get { return (BindAsInput || BindAsOutput || BindAsAttribute); }
        }

        public IConvGwPoint GwPoint
        {
            get { return m_oGwPoint; }
        }

        public String Value
        {
            get { return m_strValue; }
        }

        public bool HasValue
        {
            get { return (m_strValue != null); }
        }

        #endregion
    }
}
