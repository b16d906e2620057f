using System.Xml.Serialization;

namespace JALBERIO.FXCommProBacNet.UI.Application.Watch
{
    /// <summary>
    /// A device watch template as saved in a .bcnttem file and in the session's WatchView.
    /// </summary>
    [XmlRoot("DeviceTemplate")]
    public class FXDeviceTemplateData
    {
        [XmlAttribute]
        public string TemplateName;

        [XmlArray("Objects")]
        [XmlArrayItem("Object")]
        public DeviceTemplateObjectsObject[] Objects;
    }

    public class DeviceTemplateObjectsObject
    {
        [XmlAttribute]
        public string Name;

        [XmlAttribute]
        public string Type;

        [XmlAttribute]
        public string Description;
    }

    /// <summary>
    /// The controllers under device watch, as saved in the session.
    /// </summary>
    [XmlRoot("WatchedDevices")]
    public class FXWatchedDevicesData
    {
        [XmlElement("WatchedDevice")]
        public WatchedDevice[] Items;
    }

    public class WatchedDevice
    {
        [XmlAttribute]
        public string Name;

        [XmlAttribute]
        public int PhysicalAddress;

        [XmlAttribute]
        public string DeviceId;

        [XmlAttribute]
        public int NetworkNumber;
    }

    /// <summary>
    /// The objects under object watch, as saved in the session.
    /// </summary>
    [XmlRoot("WatchedObjects")]
    public class FXWatchedObjectsData
    {
        [XmlElement("WatchedObject")]
        public WatchedObject[] Items;
    }

    public class WatchedObject
    {
        [XmlAttribute]
        public string Name;

        [XmlAttribute]
        public string Type;

        [XmlAttribute]
        public string DeviceName;

        [XmlAttribute]
        public int DeviceAddress;

        [XmlAttribute]
        public string DeviceId;

        [XmlAttribute]
        public int DeviceNetwork;
    }
}
