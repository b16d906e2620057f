/*
 * Holds one set of hardware resources taken from a device's supported resources, and lets callers
 * set parameter values in it by resource type and parameter ID. AddHwResources must be called
 * before SetHwResourceParameterValue, and a second call replaces the set.
 */
using System;

using JALBERIO.Common.Application.Data;
using JALBERIO.Common.Resources;
using JALBERIO.Common.Devices;
using JALBERIO.Utilities.Cloning;
namespace JALBERIO.FX.Applications.Data
{
   public class HwResourcesBuilder : UnknownBuilder, IHwResourcesBuilder
   {
      #region member variables

      IHWResources m_oHwResources;
      IDeviceFactory m_oDeviceFactory;
      #endregion member variables

      #region constructor

      public HwResourcesBuilder()
      {
         pInitialize();
      }

      public HwResourcesBuilder(ICompositeBuilder CompositeBuilder)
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

      #region IHwResourcesBuilder Members

      public IHWResources GetResult()
      {
         return m_oHwResources;
      }

      public void AddHwResources(string strDeviceID, string strDevFwVersion)
      {
         IDevice oDevice = m_oDeviceFactory.CreateDevice(strDeviceID, strDevFwVersion);
         IHWResources oTmpHwResources = oDevice.SupportedHwResources;
         // The builder keeps what CloningUtility.Clone returns, and later parameter changes are
         // made on that object.
         m_oHwResources = CloningUtility.Clone<IHWResources>(oTmpHwResources);
      }

      /// <summary>
      /// The string is turned into a value by the parameter's own type through CreateValue, so its
      /// format must suit that type.
      /// </summary>
      public void SetHwResourceParameterValue(eResourceType ResourceType, string strParameterID, string strValue)
      {
         IHWResource oHwResource = m_oHwResources[ResourceType];
         JALBERIO.Common.Services.IParameter oParam = oHwResource.Parameters.GetItemByKey(strParameterID);
          oParam.Value = oParam.Type.CreateValue(strValue);
      }
      #endregion IHwResourcesBuilder Members

      #endregion methods
   }
}
