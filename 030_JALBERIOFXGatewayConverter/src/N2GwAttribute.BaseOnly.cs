/*
 * Adds no behaviour of its own; every member comes from BaseGwAttribute, built from the XML node
 * and the owning point.
 */
using System.Xml;
using JALBERIO.FX.Devices.Gateway;

namespace JALBERIO.FX.GatewayConverter
{
    internal class N2GwAttribute : BaseGwAttribute
    {
        internal N2GwAttribute(XmlNode oXmlNodeGwAttrib, IGwPoint oGwPoint)
            : base(oXmlNodeGwAttrib, oGwPoint)
        {
        }
    }
}
