/*
 * Builds an N2 gateway attribute from its XML item, taking its short name and enabled state from
 * the UserName and Enable children.
 */
using System;
using System.Xml;
using JALBERIO.Utilities.DesignByContract;

namespace JALBERIO.FX.Applications.Data.Converters.GatewayConverter
{

	internal class ConvN2GwAttribute : ConvBaseGwAttribute
	{
		internal ConvN2GwAttribute(XmlNode oXmlNode, IConvGwPoint oGwPoint)
			: base(oXmlNode, oGwPoint)
		{
			string strUserName = oXmlNode.SelectSingleNode("UserName").InnerText;

			// Strips the leading device user name, e.g. "AHU1_ZN_T" on device "AHU1" gives "ZN_T";
			// null means no underscore prefix matched the device.
			m_strShortName = ConvUtility.GetObjectItemPart(oGwPoint.Device, strUserName);
			Check.Assert(m_strShortName != null, "N2GwAttribute.CTOR() - Gateway Attribute \"" + strUserName + "\" has an unknown format");

			// Only the exact text "1" enables.
			m_bEnabled = (oXmlNode.SelectSingleNode("Enable").InnerText == "1");
		}

		/// <summary>
		/// Returns the stored field as is, with no database lookup.
		/// </summary>
		protected override string GetAttributeNumber()
		{
			return m_strAttributeNumber;
		}
	}
}
