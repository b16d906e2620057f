/*
 * Builds a device network tree one device at a time and hands back handles that callers pass in
 * again as parents. The factory is fetched from the repository when the builder is constructed.
 * The first AddDevice call creates the network structure with that device as its root. Each later
 * call creates a device under the given parent and adds it to that parent's local bus. GetResult
 * returns the structure, or null if no device was added.
 */
using JALBERIO.Common.Application.Data;
using JALBERIO.Common.DeviceNetwork;

namespace JALBERIO.FX.Applications.Data
{
   public class DeviceNetworkStructureBuilder : UnknownBuilder, IDeviceNetworkStructureBuilder
   {
      #region member variables

      IDeviceNetworkStructureFactory m_oDeviceNetworkStructureFactory;
      /// <summary>
      /// Null until the first AddDevice call, and whether it is null decides if a new device
      /// becomes the root or a bus child.
      /// </summary>
      INetworkStructure m_oNetworkStructure;

      #endregion member variables

      #region constructor

      public DeviceNetworkStructureBuilder()
      {
         pInitialize();
      }

      public DeviceNetworkStructureBuilder(ICompositeBuilder oCompositeBuilder)
         : base(oCompositeBuilder)
      {
         pInitialize();
      }

      #endregion constructor

      #region methods

      private void pInitialize()
      {
         m_oDeviceNetworkStructureFactory = JALBERIO.FX.Common.FactoryRepository.GetFactory<IDeviceNetworkStructureFactory>();
      }

      #region IDeviceNetworkStructureBuilder Members

      /// <summary>
      /// A parent handle must come from this builder, because it is unwrapped by casting to the
      /// private Handle type. A null parent handle gives a null parent, which suits the first
      /// (root) call. Once the root exists, the parent must be an INetworkFXDevice for the new
      /// device to be attached to its local bus.
      /// </summary>
      public IHandle<INetworkDevice> AddDevice(IHandle<INetworkDevice> oParentDeviceHandle, eNetworkDeviceType eDeviceType, string strKey, byte nN2Address)
      {
         INetworkDevice oParentDevice = null;
         if (oParentDeviceHandle != null)
         {
            Handle<INetworkDevice> oParentHandle = oParentDeviceHandle as Handle<INetworkDevice>;
            oParentDevice = oParentHandle.BoxedObject;
         }

         INetworkDevice oNetworkDevice = m_oDeviceNetworkStructureFactory.CreateNetworkDevice(oParentDevice, eDeviceType, strKey, nN2Address);
         if (m_oNetworkStructure == null)
         {
            m_oNetworkStructure = m_oDeviceNetworkStructureFactory.CreateNetworkStructure(oNetworkDevice as INetworkFXDevice);
         }
         else
         {
            INetworkFXDevice oParentFXDevice = oParentDevice as INetworkFXDevice;
            oParentFXDevice.AddLocalBusDevice(oNetworkDevice);
         }

         Handle<INetworkDevice> oHandle = new Handle<INetworkDevice>() { BoxedObject = oNetworkDevice };
         return oHandle;
      }

      INetworkStructure IDeviceNetworkStructureBuilder.GetResult()
      {
         return m_oNetworkStructure;
      }

      #endregion IDeviceNetworkStructureBuilder Members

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
