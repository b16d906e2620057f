/*
 * Read-only identity of a region: eN2Type index, name and description.
 */
using System;

using JALBERIO.Common.Types;

namespace JALBERIO.Common.Network.N2
{
    public interface IRegion
    {
        eN2Type Index 
        {get;}
        string Name 
        {get;}
        string Description 
        {get;}
    }
}
