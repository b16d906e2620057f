/*
 * Describes a native object that reports its connected device count as a single byte (0 to 255).
 */
using System;

using JALBERIO.Common.Types;
using JALBERIO.Common.Items;

namespace JALBERIO.Common.Objects
{
    public interface IRoomSensor : INativeObject
    {
        Byte NumOfConnectedDevice { get; }
    }
}
