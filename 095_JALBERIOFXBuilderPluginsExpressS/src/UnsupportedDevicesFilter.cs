using JALBERIO.Common.Application;
using JALBERIO.Common.Items;
using JALBERIO.Common.Objects;

using JALBERIO.Common.Macro;
using JALBERIO.Utilities;
using JALBERIO.FXBuilder.Plugins.Express.Server.IOM;


namespace JALBERIO.FXBuilder.Plugins.Express.Server
{
    /// <summary>
    /// Exclude generic and unsupported devices to avoid the device naming problem.
    /// </summary>
    public class UnsupportedDevicesFilter : AbstractDeviceFilter
    {
        public UnsupportedDevicesFilter()
        {
        }
        
        /// <summary>
        /// No exclusion message is recorded, so the device is rejected without a reason.
        /// </summary>
        public override bool CheckDevice(DeviceIOMCouple oDevIOM, IApplication oApplication, bool stopAtFirstError)
        {
            return (oDevIOM.IsCFMTargetDevice);
        }
    }
}
