/*
 * Base for sorters that reorder an IList in place using a comparer; subclasses share Swap.
 */
using System.Collections.Generic;

namespace JALBERIO.Common.Utilities.GenericsDataStructures.Sorting
{
    /// <summary>
    /// Base of the in-place list sorters.
    /// </summary>
    public abstract class Sorter<T>
    {
        public abstract void Sort(IList<T> list, IComparer<T> comparer);

        protected static void Swap(IList<T> list, int left, int right)
        {
            // Swaps the two positions through a temporary; equal indices leave the list unchanged.
            T temp = list[left];
            list[left] = list[right];
            list[right] = temp;
        }
    }
}
