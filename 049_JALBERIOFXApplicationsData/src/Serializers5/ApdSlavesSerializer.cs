/*
 * SerializePart returns null for any application, so callers get no slaves element from this
 * class.
 */
using System.Xml;
using JALBERIO.Common.Application;
using JALBERIO.FX.Applications.Data.Serializers;

namespace JALBERIO.FX.Applications.Data.Serializers5
{
    public class ApdSlavesSerializer : ApdApplicationPartSerializer
    {
        public override XmlElement SerializePart(XmlDocument destDoc, IApplication oApplication)
        {
            return null;
        }

    }
}
