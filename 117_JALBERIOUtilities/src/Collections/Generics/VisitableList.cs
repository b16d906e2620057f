using System;
using System.Collections.Generic;
using JALBERIO.Common.Utilities.GenericsDataStructures.Visitors;

namespace JALBERIO.Utilities.Collections.Generics
{
    /// <summary>
    /// A list whose elements a visitor can walk, in list order.
    /// </summary>
    public class VisitableList<T> : List<T>
    {
        public VisitableList()
        {
        }

        public VisitableList(IEnumerable<T> collection)
            : base(collection)
        {
        }

        /// <summary>
        /// Visits the elements from the first until the visitor reports HasCompleted.
        /// </summary>
        public void Accept(IVisitor<T> visitor)
        {
            if (visitor == null)
            {
                throw new ArgumentNullException("visitor");
            }

            foreach (T item in this)
            {
                visitor.Visit(item);
                if (visitor.HasCompleted)
                {
                    break;
                }
            }
        }
    }
}
