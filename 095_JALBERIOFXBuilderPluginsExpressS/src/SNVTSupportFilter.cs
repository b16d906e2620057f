/*
 * Excludes a device/IOM pair when any data type used by the application is not supported by it.
 * The used types come from the statistics of the whole application, not from a single device
 * application. Either the first unsupported type or a combined list of all of them is reported,
 * depending on stopAtFirstError.
 */
using System;

using JALBERIO.Common.Application;
using JALBERIO.Common.Items;
using JALBERIO.Common.Objects;

using JALBERIO.Common.Macro;
using JALBERIO.Utilities;
using JALBERIO.FXBuilder.Plugins.Express.Server.IOM;
using JALBERIO.Common.Types;

namespace JALBERIO.FXBuilder.Plugins.Express.Server
{
	/// <summary>
	/// Check if all SNVTs of the application are supported by the device
	/// </summary>
	public class SNVTSupportFilter : AbstractDeviceFilter
	{
        public override bool CheckDevice(DeviceIOMCouple oDevIOM, IApplication oApplication, bool stopAtFirstError)
        {
            IApplicationStatistics info = (oApplication as IContainerElement).Statistics as IApplicationStatistics;
            return _filterSNVTSupport(oDevIOM, info, stopAtFirstError);
        }
        
        private bool _filterSNVTSupport(DeviceIOMCouple oDevIOM, IApplicationStatistics info, bool stopAtFirstError)
        {
            bool bRet = true;
            string sExceptionMsg = "";
            // Type ids are appended to the message even in stop mode, but there only the
            // single-type message reaches ExcludeDevice, at the first miss.
            foreach (ITypeInfo oTypeInfo in info.UsedSNVTs)
            {
                if (!oDevIOM.SupportsSNVT(oTypeInfo))
                {
                    bRet = false;
                    sExceptionMsg += "  - " + oTypeInfo.Id + "\n ";
                    if (stopAtFirstError)
                    {
                        ExcludeDevice(oDevIOM, "Data Type not supported: " + oTypeInfo.Id );
                        return false;
                    }
                }
            }
            if (!bRet)
            {
                ExcludeDevice(oDevIOM, "Types not supported:\n " + sExceptionMsg);
            }
            return bRet;
        }
    }
}
