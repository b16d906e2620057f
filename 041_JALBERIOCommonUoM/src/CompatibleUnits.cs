/*
 * Groups system-specific unit entries by measurement system and keeps several entries per system
 * in insertion order; enumeration yields one list for each system that has at least one entry.
 */
using System;
using System.Collections.Generic;
using System.Collections;

namespace JALBERIO.Common.UoM
{
    [Serializable]
    class CompatibleUnits : ICompatibleUnits
    {
        private Dictionary<eMeasureSystem, List<ISystemUoM>> InternalMap;

        public CompatibleUnits()
        {
            InternalMap = new Dictionary<eMeasureSystem, List<ISystemUoM>>();
        }

        /// <summary>
        /// The first Add for a system creates its list, so no system ever maps to an empty list.
        /// </summary>
        public void Add(eMeasureSystem key, SystemUoM UoM)
        {
            if (!InternalMap.ContainsKey(key))
                InternalMap.Add(key, new List<ISystemUoM>());
            
            InternalMap[key].Add(UoM);
        }

        /// <summary>
        /// A system that was never added throws KeyNotFoundException; there is no fallback to
        /// another system.
        /// </summary>
        public List<ISystemUoM> this[eMeasureSystem key]
        {
            get
            {
                return InternalMap[key];
            }
        }

        #region IEnumerable<List<ISystemUoM>> Members

        IEnumerator IEnumerable.GetEnumerator()
        {
            return InternalMap.Values.GetEnumerator();
        }

        public IEnumerator<List<ISystemUoM>> GetEnumerator()
        {
            return (IEnumerator<List<ISystemUoM>>)(InternalMap.Values.GetEnumerator());
        }
        #endregion
    }
}
