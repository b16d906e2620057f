/*
 * Synchronizable N2 profile over an IApplication, holding regions found by eN2Type or name, points
 * found by key, and an enumeration of all points; InitializeRegionsCapabilities takes an IDevice
 * to set up region capabilities.
 */
using System.Collections;
using System.Collections.Generic;

using JALBERIO.Common.Application;
using JALBERIO.Common.Types;
using JALBERIO.Common.Exceptions;
using JALBERIO.Common.Devices;

namespace JALBERIO.Common.Network.N2
{
    public interface IN2Profile : ISynchronizableProtocolProfile<IApplication>
    {
        IEnumerable<IN2Region> Regions
        { get;}

        IN2Point GetPointFromKey (string strKey);

        IN2Region GetN2Region(eN2Type eRegionID);

        IN2Region GetN2Region(string strRegionName);

        void InitializeRegionsCapabilities(IDevice oDevice);

        IEnumerable<IN2Point> AllN2Points
        {get;}
    }
}
