/*
 * Sorts a list in place with bubble sort, comparing neighbouring elements through the given
 * comparer and exchanging them with the inherited Swap.
 */
using System;
using System.Collections.Generic;


namespace JALBERIO.Common.Utilities.GenericsDataStructures.Sorting
{
    public class BubbleSorter<T> : Sorter<T>
    {
        public BubbleSorter()
        {
        }

        public override void Sort( System.Collections.Generic.IList<T> list, System.Collections.Generic.IComparer<T> comparer )
        {
            if ( list == null )
            {
                throw new ArgumentNullException( "list" );
            }

            if ( comparer == null )
            {
                throw new ArgumentNullException( "comparer" );
            }

            // check if the list is empty or contains a single element
            if ( list.Count <= 1 )
            {
                return;
            }

            // Each outer pass carries the largest remaining element up to index1, so positions
            // above index1 are already final. For example, with [3,1,2] and index1 = 2, the pass
            // swaps to [1,3,2] and then to [1,2,3].
            for ( int index1 = list.Count - 1;
                  index1 >= 0;
                  index1-- )
            {
                for ( int index2 = 0; index2 < index1; index2++ )
                {
                    // Only a strictly positive result swaps, so equal elements keep their relative
                    // order.
                    if ( comparer.Compare( list[ index2 ],
                                           list[ index2 + 1 ] ) > 0 )
                    {
                        Swap( list, index2, index2 + 1 );
                    }
                }
            }

        }
    }
}
