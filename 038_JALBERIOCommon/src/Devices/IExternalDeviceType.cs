/*
 * An external device type with an ID, description, category and mapped channel info.
 */
using JALBERIO.Common.Resources;
using JALBERIO.Common.Application.Compiler;

namespace JALBERIO.Common.Devices
{
    public interface IExternalDeviceType
    {
        int Id { get; }
        string Description { get; }
        IExternalDeviceCategory Category { get; }
        IMappedChannelInfo MappedChannelInfo {get;}
    }
}
