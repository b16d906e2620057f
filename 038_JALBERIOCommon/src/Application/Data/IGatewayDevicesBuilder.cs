/*
 * Builds the list of gateway devices for a master device. Initialize takes the master device ID
 * and firmware version, and then devices and their points are added. Each add returns a handle,
 * and the Update methods that follow take that handle to refine the device or point it names.
 * GetResult yields the finished list.
 */
using System.Collections.Generic;

using JALBERIO.Common.Devices.Gateway;
using System.Xml;

namespace JALBERIO.Common.Application.Data
{
    public interface IGatewayDevicesBuilder : IUnknownBuilder
    {
        void Initialize(string strMasterDeviceID, string MasterDeviceFwVer);
        IHandle<IGatewayDevice> AddGatewayDevice(eGwDeviceType DeviceType, string strSubType, string strKey, string strName, int nAddress);
        void UpdateSys91GatewayDevice(IHandle<IGatewayDevice> oHandleGwDevice, XmlNode oXmlNodeGwDevice);
        IHandle<IGatewayDevPoint> AddGatewayPoint(IHandle<IGatewayDevice> oHandleGwDevice, string strShortName,
                                                  string strDex, string strItemNum, string strRegionID);
        void UpdateN2GatewayAttributes(IHandle<IGatewayDevPoint> oHandleGwPoint, XmlNode oXmlNodeGwAttributes);
        IList<IGatewayDevice> GetResult();
    }
}
