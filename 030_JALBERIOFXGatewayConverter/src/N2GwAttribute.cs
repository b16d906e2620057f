/*
 * A gateway attribute whose short name is derived from its XML user name through
 * Utility.GetObjectItemPart and the owning point's device. Its attribute number is the value read
 * from the XML.
 */
namespace JALBERIO.FX.GatewayConverter
{
    using System;
    using System.Diagnostics;
    using System.Xml;

    internal class N2GwAttribute : BaseGwAttribute
    {
        # region Data members
        // Constructor:
        // ===========
        internal N2GwAttribute(XmlNode oXmlNode, IGwPoint oGwPoint) : base(oXmlNode, oGwPoint)
        {
            string strUserName = oXmlNode.SelectSingleNode("UserName").InnerText;

            // Point name and Attribute shortname will be matched using the DCS3 part number.
            m_strShortName = Utility.GetObjectItemPart(oGwPoint.Device, strUserName);
            // The assert is checked only in debug builds, so a null short name is not rejected in
            // release builds.
            Debug.Assert(!(m_strShortName == null),
                "N2GwAttribute.CTOR() - Gateway Attribute \"" + strUserName + "\" has an unknown format");

            // Attributes are enabled on point basis.
            m_bEnabled = oXmlNode.SelectSingleNode("Enable").InnerText == "1";
        }

        #endregion

        # region Overriden Methods
        protected override string GetAttributeNumber()
        {
            // Returned as read, with no conversion.
            return m_strAttributeNumber;
        }
        # endregion
    }
}
