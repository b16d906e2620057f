/*
 * Extends a category with a further Category property, a channel type and direction, and the
 * external device types listed under it.
 */
using System;

using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.Common.Devices
{
    public interface IExternalDeviceUICategory : IExternalDeviceCategory
    {
        IExternalDeviceCategory Category { get; }
        eChannelType Type { get; }
        eChannelDirection Direction { get; }
        IReadOnlyList<IExternalDeviceType> ExternalDeviceTypes { get; }
    }
}
