/*
 * An N2 region holding points, with capabilities set up from an IDevice; points change through
 * AddPoint and RemovePoint, while count and key lookup are read-only.
 */
using System.Collections;
using System.Collections.Generic;

using JALBERIO.Common.Application;
using JALBERIO.Common.Devices;

namespace JALBERIO.Common.Network.N2
{
    public interface IN2Region : IRegion
    {
        IN2RegionCapabilities RegionCapabilities 
        { get; }

        void InitializeRegionCapabilities(IDevice oDevice);

        void AddPoint(IN2Point oN2Point);

        void RemovePoint(IN2Point oN2Point);

        IEnumerable<IN2Point> Points 
        { get; }
        
        int NumberOfPoints
        { get; }
        
        IN2Point GetPoint(string strNetworkItemKey);
    }
}
