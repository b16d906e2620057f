/*
 * A region holding a mutable List of PRN points.
 */
using System.Collections.Generic;

namespace JALBERIO.Common.Network.N2
{
    public interface IPRNRegion : IRegion
    {
        List<IPRNPoint> Points 
        { get; }
    }
}
