/*
 * Serializes only the device application's Events collection, through the
 * Serializers.ApdEventsSerializer class, as a device-application part.
 */
using System.Xml;
using JALBERIO.Common.Application;
using JALBERIO.FX.Applications.Data.Serializers;

namespace JALBERIO.FX.Applications.Data.Serializers5
{
  public class ApdEventsSerializer : ApdDeviceApplicationPartSerializer
  {

    public override XmlElement SerializePart(XmlDocument destDoc, IDeviceApplication oDevApplication)
    {
      // The namespace prefix is needed because, inside Serializers5, the bare name
      // ApdEventsSerializer would resolve to this class.
      Serializers.ApdEventsSerializer eventSerializer = new Serializers.ApdEventsSerializer();
      return eventSerializer.Serialize(destDoc, oDevApplication.Events);
    }
  }
}
