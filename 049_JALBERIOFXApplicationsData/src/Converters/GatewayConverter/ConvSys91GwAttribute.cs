/*
 * Builds a Sys91 gateway attribute from its XML item and looks up its attribute number in the
 * gateway database each time it is asked for.
 */
using System;
using System.Xml;
using JALBERIO.Utilities.DesignByContract;

namespace JALBERIO.FX.Applications.Data.Converters.GatewayConverter
{
	internal class ConvSys91GwAttribute : ConvBaseGwAttribute
	{
		internal ConvSys91GwAttribute(XmlNode oXmlNode, IConvGwPoint oGwPoint)
			: base(oXmlNode, oGwPoint)
		{
			string strUserName = oXmlNode.SelectSingleNode("UserName").InnerText;
            string strObjectItem = ConvUtility.GetObjectItemPart(oGwPoint.Device, oXmlNode.SelectSingleNode("UserName").InnerText);
            Check.Assert(strObjectItem != null, "Sys91GwAttribute.CTOR() - Gateway Attribute \"" + strUserName + "\" has an unknown format");

			// IT IS NOT POSSIBLE TO DETERMINE NODE, LINK, SUBNET, BACNET NET AT THIS STEP!
			int nIndex = strObjectItem.IndexOf('_');
			Check.Assert(nIndex != -1, "Sys91GwAttribute.CTOR() - Can't find the expected underscore in \"" + strObjectItem + "\"");

			// E.g. "DEV_MOD1_ATTR" on device "DEV" leaves "MOD1_ATTR", and the text after its
			// first underscore, "ATTR", becomes the short name.
			m_strShortName = strObjectItem.Substring(nIndex + 1);
		}

		protected override string GetAttributeNumber()
		{
			string strSubType = m_oGwPoint.Device.SubType;

			// Looked up on each call from the device SubType, the owning point's short name and
			// this attribute's short name.
			string strAttributeOffset = ConvGlobals.GatewayDBase.GetSys91AttributeOffset(strSubType, m_oGwPoint.ShortName, m_strShortName);
			
			return strAttributeOffset;
		}
	}
}
