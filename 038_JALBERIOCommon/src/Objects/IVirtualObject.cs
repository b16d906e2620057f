/*
 * An object linked to an external device, with a settable flag for whether it is used.
 */
using JALBERIO.Common.Devices;
using JALBERIO.Common.Types;
using JALBERIO.Common.Items;

namespace JALBERIO.Common.Objects
{
    public interface IVirtualObject : IExternalDeviceLinkedObject
    {
        bool IsUsed { get; set; }
    }
}
