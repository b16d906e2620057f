/*
 * A read-only, cloneable list of hardware resources that can also be indexed by resource type.
 */
using System;
using JALBERIO.Utilities.Collections.Generics;


namespace JALBERIO.Common.Resources
{
    public interface IHWResources : IReadOnlyList<IHWResource>, ICloneable
    {

        IHWResource this[eResourceType type] { get; }
    }
}
