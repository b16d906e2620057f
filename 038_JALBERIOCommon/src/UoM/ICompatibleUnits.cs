/*
 * Groups compatible units into one list per measure system, indexed by system.
 */
using System.Collections.Generic;

namespace JALBERIO.Common.UoM
{
    public interface ICompatibleUnits : IEnumerable<List<ISystemUoM>>
    {
        List<ISystemUoM> this[eMeasureSystem key] { get;}
    }
}
