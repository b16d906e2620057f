/*
 * Holds one gateway database object that the whole converter shares. The static constructor
 * creates it once through the device factory held by the factory repository.
 */
using JALBERIO.Utilities;
using JALBERIO.Common.Devices.Gateway;
using JALBERIO.Common.Items;
using JALBERIO.Common.Objects;
using JALBERIO.FX.Common;
using JALBERIO.Common.Devices;

namespace JALBERIO.FX.Applications.Data.Converters.GatewayConverter
{
    internal static class ConvGlobals
    {
        static IGatewayDBase ms_oGatewayDBase = null;

        /// <summary>
        /// Runs before GatewayDBase is first read. If it throws, the type fails to initialise, and
        /// every later access throws TypeInitializationException.
        /// </summary>
        static ConvGlobals()
        {
            IDeviceFactory oDeviceFactory = FactoryRepository.GetFactory<IDeviceFactory>();
            ms_oGatewayDBase = oDeviceFactory.CreateGatewayDBase();
        }

        internal static IGatewayDBase GatewayDBase
        {
            get { return ms_oGatewayDBase; }
        }
    }
}
