/*
 * An external device type that adds an integer FwId.
 */
using JALBERIO.Common.UoM;
using JALBERIO.Common.Resources;
using JALBERIO.Common.Application.Compiler;

namespace JALBERIO.Common.Devices
{
    public interface IAnalogExternalDeviceType : IExternalDeviceType
    {
        int FwId { get; }
    }
}
