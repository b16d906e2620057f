using JALBERIO.Common.Application.Data;
using JALBERIO.Common.Devices;
using JALBERIO.FX.Common;

namespace JALBERIO.FX.Applications.Data
{
    /// <summary>
	/// handle to interfaces for comm pro apps builder.
	/// </summary>
	public class CommProDeviceAppsBuilder : DeviceAppsBuilder
	{
	
		/// <summary>
		/// Constructor
		/// </summary>
		/// <param name="oCompositeBuilder">composit builder of underlying builders</param>
		public CommProDeviceAppsBuilder(ICompositeBuilder oCompositeBuilder) : base( oCompositeBuilder)
		{
		}

        /// <summary>
        /// Creates an empty device from name and firmware version only, in place of the base
        /// builder's device creation.
        /// </summary>
        protected override IDevice _doCreateDevice(string deviceName, string fwVer)
        {
            return m_oDeviceFactory.CreateDeviceEmpty(deviceName, fwVer);
        }
    }
}
