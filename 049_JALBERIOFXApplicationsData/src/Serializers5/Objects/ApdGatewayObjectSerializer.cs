/*
 * Serializes a gateway object exactly as the base object serializer does, returning the base
 * element unchanged.
 */
using System.Xml;
using JALBERIO.Common.Macro;
using JALBERIO.Common.Application.Compiler;
using JALBERIO.Utilities.Xml;
using JALBERIO.Common.Drawing;
using JALBERIO.Utilities.Drawing;

namespace JALBERIO.FX.Applications.Data.Serializers5.Objects
{
    public class ApdGatewayObjectSerializer : ApdAppObjectSerializer
    {
        public override XmlElement Serialize(XmlDocument destDoc, IApplicationElement oElement)
        {
            XmlElement ret = base.Serialize(destDoc, oElement);
            return ret;
        }

    }
}
