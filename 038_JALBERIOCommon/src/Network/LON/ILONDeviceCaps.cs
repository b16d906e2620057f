/*
 * Read-only LON capability limits of one named device: counts and storage as int, file sizes as
 * long, and the cross table kind. It also lists standard profiles, and returns system CP and NV
 * lists for whichever eMeasureSystem the caller passes on each call.
 */
using System.Collections;
using System.Collections.Generic;

using JALBERIO.Common.UoM;

namespace JALBERIO.Common.Network.LON
{
    public interface ILONDeviceCaps
    {
        int MaxNVCount {get;}
        int MaxCPCount {get;}
        int MaxNVStorage {get;}
        int MaxCPStorage {get;}
        int MaxRxHbtNVs {get;}
        int MaxCOVCPs { get; }
        long MaxCPFile2Size { get; }
        long MaxSISDFileSize { get; }
        int MaxCovNVOs { get; }
        eCrossTable CrossTableType { get; }

        IList<ILONTuningCP> GetSystemCPs(eMeasureSystem MeasureSystem);
        IList<ILONNetworkNV> GetSystemNVs(eMeasureSystem MeasureSystem);

        IList<ILONStandardProfile> StandardProfiles {get;}

        string DeviceName {get;}
    }
}
