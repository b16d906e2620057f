/*
 * Gathers an Express application's identity, CDB format and network profile with its lists of
 * device applications and CDB areas, plus a flag marking it as new.
 */
using System.Collections.Generic;
using JALBERIO.Common.Network;
using JALBERIO.Common.Application;
using JALBERIO.Common.Types;

namespace JALBERIO.Common.Express
{
    public interface IExpressApplication
    {
        string ApplicationGUID { get; }
        eCDBApplicationFormat CDBAppFormat { get; }
        INetworkProfile NetworkProfile { get; }
        List<IDeviceApplication> DeviceApplications { get; }
        List<ICDBArea> CDBAreas { get; }
        bool IsNewApplication { get; }
    }
}
