/*
 * Orders objects by the string each exposes through ObjectValue. A null object counts as an empty
 * string, so it sorts before any non-empty value.
 */
using System;
using System.Collections.Generic;

namespace JALBERIO.Common.Utilities
{
    public class DeepObjectComparer<T> : IComparer<T> where T : IDeepComparableObject
    {
        public int Compare(T x, T y)
        {
            string valueToCompare1 = (x == null ? "" : ((IDeepComparableObject)x).ObjectValue);
            string valueToCompare2 = (y == null ? "" : ((IDeepComparableObject)y).ObjectValue);
            return valueToCompare1.CompareTo(valueToCompare2);
        }
    }
}
