/*
 * PRN content: a header and a mutable List of regions.
 */
using System.Collections.Generic;

namespace JALBERIO.Common.Network.N2
{
    public interface IPRNProfile
    {
        IPRNHeader Header
        { get; } 

        List<IPRNRegion> Regions 
        { get; } 
    }
}
