using System;
using System.Xml.XPath;
using System.Reflection;
using JALBERIO.FXCommProBacNet.Engine.Core;

namespace JALBERIO.FXCommProBacNet.Engine.Core
{
    /// <summary>
    /// Devices database reads and serves information of the device which is represented by
    /// the familyId
    /// </summary>
    /// <remarks>
    /// This class is implemented as singleton. Since embedded resources cannot be updated, 
    /// singleton is needed to avoid all the instances from hitting the embedded resource 
    /// reading.
    /// </remarks>
    class DeviceInfosDBManager: IDeviceInfosDBManager
    {
        private static DeviceInfosDBManager _instance;
        /// <summary>
        /// xml document containing the devices information
        /// </summary>
        private XPathDocument _devicesDoc;
        private static String _snvtfilePath = "SNVTs.xml";
        /// <summary>
        /// Default constructor
        /// </summary>
        protected DeviceInfosDBManager()
        {
            System.IO.Stream stream =
                    Assembly.GetExecutingAssembly().GetManifestResourceStream("JALBERIO.FXCommProBacNet.Engine.DevicesInfo.xml");
           _devicesDoc = new XPathDocument(stream);
        }

        public static String SNVTPath()
        {
            return _snvtfilePath;
        }

        /// <summary>
        /// Creates the singleton instance
        /// </summary>
        /// <returns></returns>
        public static DeviceInfosDBManager Instance()
        {
            if (null == _instance)
            {
                _instance = new DeviceInfosDBManager();
            }

            return _instance;
        }

        /// <summary>
        /// Gets the ControllerName of controller whose familyId is supplied
        /// </summary>
        /// <param name="familyId"></param>
        /// <returns></returns>
        public string GetControllerName(string familyId)
        {
            string controllerName = string.Empty;

            try
            {
                XPathNavigator data = _getDeviceData(familyId);
                if (null != data)
                {
                    controllerName = data.SelectSingleNode("Name").Value;
                }
            }
            catch
            {
                throw new XPathException(familyId.ToString() + " ControllerName not found");
            }
            return controllerName;

        }

        /// <summary>
        /// Checks whether the capability is supported by the device
        /// </summary>
        /// <param name="familyId"></param>
        /// <param name="capability"></param>
        /// <returns></returns>
        public bool IsCapabilitySupported(string familyId, string capability)
        {
            bool res = false;
            try
            {
                XPathNavigator iteratorNav = _getCapability(familyId, capability);
                if (null != iteratorNav)
                {
                    res = (iteratorNav.SelectSingleNode("Supported").Value.CompareTo("1") == 0) ? true : false; 
                }
            }
            catch
            {   
                throw new XPathException(familyId.ToString() + " ControllerName not found");
            }
            return res;
        }
        /// <summary>
        /// Checks whether invalid records are to be skipped by the device
        /// during DOWNLOAD_FIRMWARE
        /// </summary>
        /// <param name="familyId"></param>
        /// <returns></returns>
        public bool SkipInvalidRecord(string familyId)
        {
            bool res = false;
            try
            {
                XPathNavigator iteratorNav = _getCapability(familyId, "DOWNLOAD_FIRMWARE");
                if (null != iteratorNav)
                {
                    res = (iteratorNav.SelectSingleNode("SkipInvalidRecord").Value.CompareTo("1") == 0) ? true : false; 
                }
            }
            catch
            {   
                throw new XPathException(familyId.ToString() + " ControllerName not found");
            }
            return res;
        }


        /// <summary>
        /// Gets the device data
        /// </summary>
        /// <param name="familyId"></param>
        /// <returns></returns>
        private XPathNavigator _getDeviceData(string familyId)
        {
            XPathNavigator data = null;
            try
            {
                XPathNavigator nav = _devicesDoc.CreateNavigator();
                XPathNodeIterator iterator = nav.Select("//Devices/Device");
                data = _findByChildValue(iterator, "FamilyID", familyId);
            }
            catch (Exception)
            {
                throw new XPathException(familyId.ToString() + " ControllerName not found");
            }
            return data;
        }

        /// <summary>
        /// Gets the first capability with the given name of the devices with the given familyId
        /// </summary>
        /// <param name="familyId"></param>
        /// <param name="capability"></param>
        /// <returns></returns>
        private XPathNavigator _getCapability(string familyId, string capability)
        {
            XPathNavigator nav = _devicesDoc.CreateNavigator();
            XPathNodeIterator devices = nav.Select("//Devices/Device");
            while (devices.MoveNext())
            {
                if (!_hasChildValue(devices.Current, "FamilyID", familyId))
                {
                    continue;
                }
                XPathNodeIterator capabilities = devices.Current.Select("Capabilities/Capability");
                XPathNavigator found = _findByChildValue(capabilities, "Name", capability);
                if (null != found)
                {
                    return found;
                }
            }
            return null;
        }

        /// <summary>
        /// Returns the first node of the iterator having a child with the given value
        /// </summary>
        private static XPathNavigator _findByChildValue(XPathNodeIterator iterator, string childName, string value)
        {
            while (iterator.MoveNext())
            {
                if (_hasChildValue(iterator.Current, childName, value))
                {
                    return iterator.Current.Clone();
                }
            }
            return null;
        }

        /// <summary>
        /// Checks whether the node has a child with the given value
        /// </summary>
        private static bool _hasChildValue(XPathNavigator node, string childName, string value)
        {
            string expected = value ?? string.Empty;
            XPathNodeIterator children = node.Select(childName);
            while (children.MoveNext())
            {
                if (children.Current.Value == expected)
                {
                    return true;
                }
            }
            return false;
        }

    }
}
