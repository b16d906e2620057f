/*
 * Serializes the local and the remote display application through a display serializer taken from
 * the FactoryRepository. Each result string is parsed as XML, and its first node is copied into a
 * "Displays" element, local before remote. When both displays are null it returns null before
 * asking for a factory.
 */
using System.Xml;
using JALBERIO.Common.Application;
using JALBERIO.Common.Displays;
using JALBERIO.FX.Common;
using JALBERIO.Utilities.Xml;

namespace JALBERIO.FX.Applications.Data.Serializers5
{
  public class ApdDisplaysSerializer : ApdDeviceApplicationPartSerializer
  {
    public override XmlElement SerializePart(XmlDocument destDoc, IDeviceApplication oDevApplication)
    {
      // Without displays nothing is written, and no display plug-in is needed.
      if (oDevApplication.Displays.Locale == null && oDevApplication.Displays.Remote == null)
        return null;

      IDisplayApplicationFactory factory       = FactoryRepository.GetFactory<IDisplayApplicationFactory>();
      IDisplayAppSerializer      serializer    = factory.CreateDisplayAppSerializer();
      IDisplayApplication        displayApp;
      string                     serializedDsp = "";
      // One XmlDocument is reused for both displays. LoadXml replaces its content, so the local
      // node is captured before the remote string is loaded.
      XmlDocument                xDoc          = new XmlDocument();
      XmlElement                 displaysEl    = null;
      XmlNode                    remoteNode    = null;
      XmlNode                    locNode       = null;

      IDisplays displays = oDevApplication.Displays;

      if (displays.Locale != null)
      {
        displayApp    = (displays.Locale);
        serializedDsp = serializer.Serialize(displayApp);
        xDoc.LoadXml(serializedDsp);
        // Only the first node of the parsed string is kept.
        locNode = xDoc.FirstChild;
      }
      if (displays.Remote != null)
      {
        displayApp    = (displays.Remote);
        serializedDsp = serializer.Serialize(displayApp);
        xDoc.LoadXml(serializedDsp);
        remoteNode = xDoc.FirstChild;
      }

      // Either node may be null here when only one display exists; both are passed to AppendNode.
      if (locNode != null || remoteNode != null)
      {
        displaysEl = destDoc.CreateElement("Displays");
        XmlUtility.AppendNode(destDoc, displaysEl, locNode);
        XmlUtility.AppendNode(destDoc, displaysEl, remoteNode);
      }

      return displaysEl;
    }
  }
}
