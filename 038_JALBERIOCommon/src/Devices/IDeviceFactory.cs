/*
 * Creates device models, device templates, the external device and IOM repositories, gateway
 * devices and points, and the gateway database. N2 gateway devices are created from a key and name
 * or from a PRN file, and both forms take the master device ID and firmware version. Sys91 devices
 * take a subtype instead. The two Update methods then apply settings from an XML node to an
 * existing gateway point or device.
 */
using System.Xml;

using JALBERIO.Utilities.Attributes;
using JALBERIO.Common.Devices.IOMs;
using JALBERIO.Common.Devices.Gateway;

namespace JALBERIO.Common.Devices
{
    /// <summary>
    /// Factory for creating devices
    /// </summary>
    [Factory]
    public interface IDeviceFactory
    {
        IIOMDevice CreateIOMDevice(string name, IIOMModel oModel);
        IDevice CreateDevice(string strDeviceID, string strFWVersion);
        IDevice CreateDeviceEmpty(string strDeviceID, string strFWVersion);
        IDeviceTemplate CreateDeviceTemplate(string sDeviceName);
        IExternalDeviceRepository CreateExternalDeviceRepository();
        IIOMRepository CreateIOMRepository();
        IGatewayDevice CreateN2GatewayDevice(string strKey, string strName, string strMasterDeviceID, string strMasterDeviceFwVer);
        IGatewayDevice CreateN2GatewayDeviceFromPRN(string strPRNFile, string strMasterDeviceID, string strMasterDeviceFwVer);
        IGatewayDevice CreateSys91GatewayDevice(string strSubType, string strKey, string strName);
        IGatewayDevPoint CreateGatewayPoint(IGatewayDevice oGwDevice, string strShortName, string strDex, string strItemNum, string strRegionID);
        void UpdateN2GatewayAttributes(IGatewayDevPoint oGwPoint, XmlNode oXmlNodeGwAttributes);
        void UpdateSys91GatewayDevice(IGatewayDevice oGatewayDevice, XmlNode oXmlNodeGwDevice);
        IGatewayDBase CreateGatewayDBase();
    }
}
