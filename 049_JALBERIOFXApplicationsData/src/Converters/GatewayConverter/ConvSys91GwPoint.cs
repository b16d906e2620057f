/*
 * Represents one Sys91 gateway module as a point. Its name comes from the XML UserName, and its
 * type and description are looked up in the gateway database. It creates its own empty attribute
 * set for the collection to fill, and reports itself enabled when any attribute is.
 */
using System;
using System.Xml;

using JALBERIO.Utilities;

namespace JALBERIO.FX.Applications.Data.Converters.GatewayConverter
{
    internal class ConvSys91GwPoint : IConvGwPoint
    {
        string m_strShortName;
        IConvGwAttributes m_oAttributes;
        ConvGwDevice m_oGwDevice;

        /// <summary>
        /// oXmlNode must have UserName and Sys91ObjectNum children; reading InnerText on a missing
        /// one throws NullReferenceException.
        /// </summary>
        internal ConvSys91GwPoint(XmlNode oXmlNode, ConvGwDevice oGwDevice)
        {
            m_oGwDevice = oGwDevice;

            m_strShortName = oXmlNode.SelectSingleNode("UserName").InnerText;
            string strObjectNumber = oXmlNode.SelectSingleNode("Sys91ObjectNum").InnerText;

            m_oAttributes = new ConvSys91GwAttributes(this);
        }

        #region Overriden methods

        public override string ToString()
        {
            return m_strShortName;
        }

        #endregion
        #region IConvGwPoint Members

        public string ID
        {
            get
            {
                // Always the empty string for these points.
                return "";
            }
        }

        public string ShortName
        {
            get { return m_strShortName; }
        }

        public IConvGwAttributes Attributes
        {
            get { return m_oAttributes; }
        }

        public ConvGwDevice Device
        {
            get { return m_oGwDevice; }
        }

        public string TypeID
        { 
            get
            {
                // Queried on every access with the device SubType and the name as given, not
                // upper-cased.
                return ConvGlobals.GatewayDBase.GetSys91ModuleAddress(m_oGwDevice.SubType, m_strShortName);
            }
        }

        public string Key
        {
            // Upper-cased so ConvSys91GwPoints.GetItem can match any casing.
            get { return m_strShortName.ToUpper();}
        }

        public string Description
        {
            get 
            {
                return ConvGlobals.GatewayDBase.GetSys91ModuleDescription(m_oGwDevice.SubType, m_strShortName);
            }
        }

        public bool Enabled
        {
            get 
            {
                // False when the set is empty.
                foreach (IConvGwAttribute oAttribute in Attributes)
                {
                	if (oAttribute.Enabled)
                	{
                		return true;
                	}
                }
                return false;
            }
        }

        #endregion
    }
}
