/*
 * Base for serializers that turn one part of a device application into an XML element.
 */
using JALBERIO.Common.Application;
using System.Xml;

namespace JALBERIO.FX.Applications.Data.Serializers5
{
  public abstract class ApdDeviceApplicationPartSerializer
  {

    public abstract XmlElement SerializePart(XmlDocument destDoc, IDeviceApplication oApplication);
  }
}
