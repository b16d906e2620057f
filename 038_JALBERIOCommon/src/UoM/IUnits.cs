/*
 * An enumerable map from measure system to system unit, filled through Add and read by the
 * indexer, with a count of entries.
 */
using System.Collections;
using System.Collections.Generic;

namespace JALBERIO.Common.UoM
{
    public interface IUnits : IEnumerable
    { 
        void Add(eMeasureSystem key, ISystemUoM unit);
        ISystemUoM this[eMeasureSystem key]
        {
            get;
        }
        int Count
        {
            get;

        }
      }
    }
