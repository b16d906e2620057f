/*
 * Container serializer for device applications whose SerializeHeader returns null and whose
 * SerializeProfile always throws. Callers must therefore not ask it for a profile.
 */
using System;
using System.Xml;
using JALBERIO.Common.Application;
using JALBERIO.Common.Macro;

namespace JALBERIO.FX.Applications.Data.Serializers5
{
  public class ApdDeviceApplicationSerializer : ApdContainerSerializer
  {

    public override XmlElement SerializeHeader(XmlDocument destDoc, IContainerElement oContainer)
    {
      return (null);
    }

    public override XmlElement SerializeProfile(XmlDocument destDoc, IContainerElement oContainer)
    {
      throw new Exception("The method or operation is not implemented.");
    }
  }
}
