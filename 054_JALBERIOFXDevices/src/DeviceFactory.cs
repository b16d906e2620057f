/*
 * DeviceFactory is a dispatcher for IDeviceFactory. Each method builds a device object directly
 * (IOM devices, empty devices, N2 gateway devices) or passes the request on. The targets are the
 * builders and DBase returned by GetInstance, or a GatewayDeviceFactory created for that one call.
 * The class holds no fields, so its methods can be called in any order, and any state shared
 * between calls can only live in the objects those GetInstance calls return.
 */
using System;
using System.Xml;

using JALBERIO.Common.Devices;
using JALBERIO.Common.Devices.IOMs;
using JALBERIO.Common.Objects;
using JALBERIO.Common.Network.LON;
using JALBERIO.Common.Devices.Gateway;

using JALBERIO.FX.Common;
using JALBERIO.FX.Devices.IOMs;
using JALBERIO.FX.Devices.Factories;
using JALBERIO.FX.Devices.Gateway;

namespace JALBERIO.FX.Devices
{
    public class DeviceFactory : IDeviceFactory
    {
        #region IDeviceFactory Members

        public IIOMDevice CreateIOMDevice(string name, IIOMModel oModel)
        {
            // A fresh GUID string is passed as the second constructor argument, so two IOM devices
            // created with the same name and model still differ in that value.
            Guid gI = Guid.NewGuid();

            return new IOMDevice(
                name,
                gI.ToString(),
                oModel
            );
        }

        public IIOMRepository CreateIOMRepository()
        {
            // The builder object itself serves as the repository.
            IOMDeviceBuilder oBuilder = IOMDeviceBuilder.GetInstance();

            return oBuilder;
        }


        public IExternalDeviceRepository CreateExternalDeviceRepository()
        {
            ExternalDeviceBuilder oBuilder = ExternalDeviceBuilder.GetInstance();
            // LoadDevices runs on every call, and its result is returned as the repository.
            return oBuilder.LoadDevices();
        }
        #endregion

        #region IDeviceFactory Members


        public IDevice CreateDevice(string strDeviceID, string strFWVersion)
        {
            DeviceBuilder objBuilder = DeviceBuilder.GetInstance();
            // Building a full device from its ID and firmware version is left entirely to
            // DeviceBuilder.
            IDevice objDevice = objBuilder.Build(strDeviceID, strFWVersion);            
            return objDevice;
        }

        public IDevice CreateDeviceEmpty(string strDeviceID, string strFWVersion)
        {
            // This uses the two-argument Device constructor: only the name and firmware version
            // are set, and the type is resolved from the name, with no channels, displays or
            // settings.
            return new Device(strDeviceID, strFWVersion);
        }

        #endregion

        #region IDeviceFactory Members

        public IDeviceTemplate CreateDeviceTemplate(string sDeviceName)
        {
            DeviceBuilder objBuilder = DeviceBuilder.GetInstance();
            // The template is built from the device name alone; no firmware version takes part.
            IDeviceTemplate oT = objBuilder.BuildTemplate(sDeviceName);
            return oT;
        }

        #endregion

        #region IDeviceFactory Members

        public IGatewayDevice CreateN2GatewayDevice(
            string strKey,
            string strName,
            string strMasterDeviceID,
            string strMasterDeviceFwVer
            )
        {
            // The master device class is looked up from the master's ID and firmware version
            // before the gateway is created, because the gateway stores that class.
            string strMasterClass =
                DBase.GetInstance().GetMasterDeviceClass(strMasterDeviceID, strMasterDeviceFwVer);

            // This always creates an N2Open gateway, with null as its second argument, using the
            // caller's key and name unchanged.
            return new GatewayDevice(
                    eGwDeviceType.N2Open,
                    null,
                    strKey,
                    strName,
                    strMasterClass
            );
        }

        public IGatewayDevice CreateN2GatewayDeviceFromPRN(
            string strPRNFile, 
            string strMasterDeviceID, 
            string strMasterDeviceFwVer
            )
        {
            // Each gateway operation below creates its own GatewayDeviceFactory, so no state
            // carries over between these calls through this class.
            GatewayDeviceFactory oFactory = new GatewayDeviceFactory();
            return oFactory.CreateN2GatewayDeviceFromPRN(
                    strPRNFile,
                    strMasterDeviceID,
                    strMasterDeviceFwVer
            );
        }

        

        public IGatewayDevice CreateSys91GatewayDevice(
            string strSubType,      
            string strKey,
            string strName              
            )
        {
            GatewayDeviceFactory oFactory = new GatewayDeviceFactory();            

            // The Sys91 gateway is built from a template chosen by the subtype, with the key and
            // name passed through.
            return oFactory.CreateSys91DeviceFromTemplate(                
                strSubType,                
                strKey,
                strName
            );
        }

        public void UpdateSys91GatewayDevice(
            IGatewayDevice oGatewayDevice,            
            XmlNode oXmlNodeGwDevice
            )
        {
            GatewayDeviceFactory oFactory = new GatewayDeviceFactory();
            // The existing gateway object is updated in place from the XML node; nothing is
            // returned.
            oFactory.UpdateSys91GatewayDevice(
                oGatewayDevice,
                oXmlNodeGwDevice
            );
        }

        #endregion

        #region IDeviceFactory Members

        public IGatewayDevPoint CreateGatewayPoint(
            IGatewayDevice oGwDevice,
            string strShortName,
            string strDex, 
            string strItemNum, 
            string strRegionID)
        {
            GatewayDeviceFactory oFactory = new GatewayDeviceFactory();
            // All five point arguments go unchanged to GatewayDeviceFactory.CreateGatewayPoint.
            return 
                    oFactory.CreateGatewayPoint(
                        oGwDevice,
                        strShortName,
                        strDex,
                        strItemNum,
                        strRegionID
            );
        }
        public void UpdateN2GatewayAttributes(            
            IGatewayDevPoint oGwPoint,
            XmlNode oXmlNodeGwAttributes
            )
        {
            GatewayDeviceFactory oFactory = new GatewayDeviceFactory();
            // The N2 attributes of an existing point are updated in place from the given XML node.
            oFactory.UpdateN2Attributes(
                oGwPoint,
                oXmlNodeGwAttributes
            );
        }       

        #endregion


        public IGatewayDBase CreateGatewayDBase() {
            // The object from DBase.GetInstance is returned as the gateway database, the same call
            // CreateN2GatewayDevice uses for its master class lookup.
            return DBase.GetInstance();
        }
    }
}
