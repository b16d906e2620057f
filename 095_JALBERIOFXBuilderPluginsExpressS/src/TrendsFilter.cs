/*
 * Excludes a device/IOM pair when the application's total trend count exceeds the pair's trend
 * limit; stopAtFirstError has no effect because only one check runs.
 */
using JALBERIO.Common.Application;
using JALBERIO.Common.Items;
using JALBERIO.Common.Objects;

using JALBERIO.Common.Macro;
using JALBERIO.Utilities;
using JALBERIO.FXBuilder.Plugins.Express.Server.IOM;

namespace JALBERIO.FXBuilder.Plugins.Express.Server
{
	/// <summary>
	/// Check if the application trends are supported by the iom
	/// </summary>
	public class TrendsFilter : AbstractDeviceFilter
	{
        public override bool CheckDevice(DeviceIOMCouple oDevIOM, IApplication oApplication, bool stopAtFirstError)
        {
            IApplicationStatistics info = (oApplication as IContainerElement).Statistics as IApplicationStatistics;
            return _filterTrends(oDevIOM, info);
        }

        private bool _filterTrends(DeviceIOMCouple oDevIOM, IApplicationStatistics info)
        {
            // A count equal to the limit passes, e.g. 8 trends with MaxNumTrends of 8.
            bool bVal = (info.NumberOfTrends <= oDevIOM.MaxNumTrends);
            if (!bVal)
            {
                ExcludeDevice(oDevIOM, "Number of trends exceeds:", info.NumberOfTrends, oDevIOM.MaxNumTrends);
            }
            return bVal;
        }
    }
}
