/*
 * A named device template with a description, family, product and channel names, and the firmware
 * versions it supports.
 */
using System.Collections.Generic;

namespace JALBERIO.Common.Devices
{
    public interface IDeviceTemplate
    {
        string Name { get;}
        string Description { get; }
        string Family { get;}
        IEnumerable<string> Products { get; }
        IEnumerable<string> Channels { get; }
        IEnumerable<IFwVersion> SupportedFWVersions { get; }
    }
}
