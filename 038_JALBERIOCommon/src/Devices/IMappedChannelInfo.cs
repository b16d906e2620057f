/*
 * Describes the channels an external device maps to: their type and direction, a minimum and
 * maximum channel count, and the circuit types.
 */
using System;
using System.Collections.Generic;

namespace JALBERIO.Common.Devices
{
    public interface IMappedChannelInfo
    {
        eChannelType Type {get;}
        eChannelDirection Direction {get;}
        int MinNumCh {get;}
        int MaxNumCh {get;}
        IEnumerable<eCircuitType> CircuitTypes {get;}
    }
}
