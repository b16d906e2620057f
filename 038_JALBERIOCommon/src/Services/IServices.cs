/*
 * A read-only, cloneable list of services that can also be indexed by service type.
 */
using System;
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.Common.Services
{
     public interface IServices : IReadOnlyList<IService>, ICloneable
    {   
        IService this[eServiceType type] { get; }
    }
}
