/*
 * Rejects a device/IOM pairing when the application holds more events than the pairing allows. It
 * reads the count from the application's statistics and reports both numbers through
 * ExcludeDevice.
 */
using JALBERIO.Common.Application;
using JALBERIO.Common.Macro;
using JALBERIO.Common.Network;
using JALBERIO.FXBuilder.Plugins.Express.Server.IOM;
using JALBERIO.FXBuilder.Plugins.Express.Server.Filters;
using JALBERIO.FX.Profiles.BACnet.Interfaces;
using JALBERIO.FX.Profiles.BACnet;
using JALBERIO.BACnet.Core;
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.FXBuilder.Plugins.Express.Server
{
    public class EventsFilter : AbstractDeviceFilter
    {
        public override bool CheckDevice(DeviceIOMCouple oDevIOM, IApplication oApplication, bool stopAtFirstError)
        {
            // Requires the application to be an IContainerElement whose Statistics is an
            // IApplicationStatistics; otherwise the casts throw.
            IApplicationStatistics info = (IApplicationStatistics)((IContainerElement)oApplication).Statistics;
            return _filterEvents(oDevIOM, info);
        }

        private bool _filterEvents(DeviceIOMCouple oDevIOM, IApplicationStatistics info)
        {
            bool result = true;
            // The limit is inclusive: with MaxNumEvents 20, 20 events pass and 21 exclude the
            // pairing.
            result = (info.NumberOfEvents <= oDevIOM.MaxNumEvents);
            if (!result)
                ExcludeDevice(oDevIOM, "Number of events exceeds:", info.NumberOfEvents, oDevIOM.MaxNumEvents);
            return result;
        }
    }
}
