/*
 * Gives a Sys91 gateway attribute a short name taken from its UserName, then looks up its
 * attribute number in the database.
 */
using System;
using System.Xml;
using System.Diagnostics;
using System.Windows.Controls;
using System.Windows;
using JALBERIO.FX.UI.Gateway;
using JALBERIO.FX.Devices.Gateway;

namespace JALBERIO.FX.GatewayConverter
{
    class Sys91GwAttribute : BaseGwAttribute
    {
        internal Sys91GwAttribute(XmlNode oXmlNode, IGwPoint oGwPoint): base(oXmlNode, oGwPoint)
        {
            string strUserName = oXmlNode.SelectSingleNode("UserName").InnerText;
            // The item part of the UserName is split at its first underscore. The text after it
            // becomes the short name, so "AI1_PV" gives "PV". The asserts only act in debug
            // builds.
            string strPointName = Utility.GetObjectItemPart(oGwPoint.Device, oXmlNode.SelectSingleNode("UserName").InnerText);
            Debug.Assert(strPointName != null, "Sys91GwAttribute.CTOR() - Gateway Attribute \"" + strUserName + "\" has an unknown format");
            int nIndex = strPointName.IndexOf('_');
            Debug.Assert(nIndex != -1, "Sys91GwAttribute.CTOR() - Can't find the expected underscore in \"" + strPointName + "\"");
            m_strShortName = strPointName.Substring(nIndex + 1);
        }

        // BaseGwAttribute implementation        
        protected override string GetAttributeNumber()
        {
            // The offset depends on the device subtype, the point's short name and this
            // attribute's short name together.
            string strSubType = m_oGwPoint.Device.SubType;
            string strOffset = DBase.GetInstance().GetSys91AttributeOffset(strSubType, m_oGwPoint.ShortName, m_strShortName);
            return strOffset;
        }
    }
}
