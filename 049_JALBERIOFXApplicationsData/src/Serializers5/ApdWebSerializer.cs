/*
 * SerializePart returns null for every device application, so no web element comes from this
 * class.
 */
using System.Xml;
using JALBERIO.Common.Application;
using JALBERIO.FX.Applications.Data.Serializers;

namespace JALBERIO.FX.Applications.Data.Serializers5
{
    public class ApdWebSerializer : ApdDeviceApplicationPartSerializer
    {
        public override XmlElement SerializePart(XmlDocument destDoc, IDeviceApplication oApplication)
        {
            return null;
        }
    }
}
