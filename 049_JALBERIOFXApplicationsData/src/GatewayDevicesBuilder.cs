/*
 * Builds the list of gateway devices and their points, and hands back handles that later calls use
 * to reach the same objects. Initialize stores the master device ID and firmware version, which
 * only N2Open devices receive when created, so it must run before such devices are added. Each
 * device is created by the device factory according to its type, given its address and appended to
 * the list. Points are created for a device and appended to its Points. The two Update methods
 * pass an XML node and the unwrapped object to the factory, which fills in the details.
 */
using System.Collections.Generic;
using System.Xml;

using JALBERIO.Common.Application.Data;
using JALBERIO.Common.Devices;
using JALBERIO.Common.Devices.Gateway;
using JALBERIO.Common.Services;

namespace JALBERIO.FX.Applications.Data
{
   public class GatewayDevicesBuilder : UnknownBuilder, IGatewayDevicesBuilder
   {
      #region member variables

      /// <summary>
      /// Created by the first AddGatewayDevice, so GetResult returns null until a device has been
      /// added.
      /// </summary>
      IList<IGatewayDevice> m_oGatewayDeviceList;
      IDeviceFactory m_oDeviceFactory;
      string m_strMasterDeviceID;
      string m_strMasterDeviceFwVer;
      #endregion member variables

      #region constructor

      public GatewayDevicesBuilder()
      {
         pInitialize();
      }

      public GatewayDevicesBuilder(ICompositeBuilder CompositeBuilder)
         : base(CompositeBuilder)
      {
         pInitialize();
      }
      #endregion constructor

      #region methods

      private void pInitialize()
      {
         m_oDeviceFactory = FX.Common.FactoryRepository.GetFactory<IDeviceFactory>();
      }

      #region IGatewayDevicesBuilder Members

      public IList<IGatewayDevice> GetResult()
      {
         return m_oGatewayDeviceList;
      }

      public void Initialize(string strMasterDeviceID, string strMasterDeviceFwVer)
      {
         m_strMasterDeviceID = strMasterDeviceID;
         m_strMasterDeviceFwVer = strMasterDeviceFwVer;
      }

       #region v2.00 add ctor param: strName
      /// <summary>
      /// strSubType is passed only to Sys91 devices, and the master device data only to N2Open
      /// devices. strKey and strName go to both. Devices are kept in the order the calls are made.
      /// </summary>
      public IHandle<IGatewayDevice> AddGatewayDevice(eGwDeviceType DeviceType, string strSubType, string strKey, string strName, int nAddress)
      {
         if (m_oGatewayDeviceList == null)
         {  m_oGatewayDeviceList = new List<IGatewayDevice>();
         }
         IGatewayDevice oGatewayDevice = null;
         switch (DeviceType)
         {
            case eGwDeviceType.N2Open:  oGatewayDevice = m_oDeviceFactory.CreateN2GatewayDevice(strKey, strName, m_strMasterDeviceID, m_strMasterDeviceFwVer); break;
            case eGwDeviceType.Sys91: oGatewayDevice = m_oDeviceFactory.CreateSys91GatewayDevice(strSubType, strKey, strName); break;
         }
         oGatewayDevice.Address = nAddress;
         m_oGatewayDeviceList.Add(oGatewayDevice);

         Handle<IGatewayDevice> oHandle = new Handle<IGatewayDevice>() { BoxedObject = oGatewayDevice };   //Create Handle
         return oHandle;
      }
      #endregion v2.00 add ctor param: strName

      /// <summary>
      /// The handle must be one returned by this builder's AddGatewayDevice, because it is
      /// unwrapped by casting to the private Handle type.
      /// </summary>
      public void UpdateSys91GatewayDevice(IHandle<IGatewayDevice> oHandleGwDevice, XmlNode oXmlNodeGwDevice)
      {
         Handle<IGatewayDevice> oHandle = oHandleGwDevice as Handle<IGatewayDevice>;
         IGatewayDevice oGatewayDevice = oHandle.BoxedObject;
         m_oDeviceFactory.UpdateSys91GatewayDevice(oGatewayDevice, oXmlNodeGwDevice);
      }

      /// <summary>
      /// The point is created with its owning device and added to that device's Points. The
      /// returned handle is what UpdateN2GatewayAttributes expects.
      /// </summary>
      public IHandle<IGatewayDevPoint> AddGatewayPoint(IHandle<IGatewayDevice> oHandleGwDevice, string strShortName, string strDex, string strItemNum, string strRegionID)
      {
         Handle<IGatewayDevice> oHandle = oHandleGwDevice as Handle<IGatewayDevice>;
         IGatewayDevice oGatewayDevice = oHandle.BoxedObject;
         IGatewayDevPoint oGatewayPoint = m_oDeviceFactory.CreateGatewayPoint(oGatewayDevice, strShortName, strDex, strItemNum, strRegionID);
         oGatewayDevice.Points.Add(oGatewayPoint);

         Handle<IGatewayDevPoint> oHandlePoint = new Handle<IGatewayDevPoint>() { BoxedObject = oGatewayPoint };   //Create Handle for context
         return oHandlePoint;
      }

      public void UpdateN2GatewayAttributes(IHandle<IGatewayDevPoint> oHandleGwPoint, XmlNode oXmlNodeGwAttributes)
      {
         Handle<IGatewayDevPoint> oHandle = oHandleGwPoint as Handle<IGatewayDevPoint>;
         IGatewayDevPoint oGatewayPoint = oHandle.BoxedObject;
         m_oDeviceFactory.UpdateN2GatewayAttributes(oGatewayPoint, oXmlNodeGwAttributes);
      }
      #endregion IGatewayDevicesBuilder Members
      #endregion methods

      #region nested types

      private class Handle<T> : IHandle<T>
         where T : class
      {
         #region properties


         public T BoxedObject { get; set; }


         #endregion properties
      }

      #endregion nested types
   }
}
