/*
 * Holds a node's descriptive fields, each a public string that stays null until it is assigned.
 */
using JALBERIO.Common;

namespace JALBERIO.Network.LON
{
    public class LonDeviceInfo
    {
        public string ProgramID;
        public string Name;
        public string Manufacturer;
        public string Category;
        public string DeviceClass;
        public string DeviceSubClass;
        public string ModelType;
        public string DeviceModel;
        public string Description;
    }
}
