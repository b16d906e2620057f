/*
 * Generic collection contract that extends ICollection<T> with visitor acceptance and IComparable.
 * It also adds checks for fixed size, empty and full.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Common.Utilities.GenericsDataStructures.Visitors;

namespace JALBERIO.FXCommProBacNet.Engine.ObjectModel
{
    //-----------------------------
    public interface IVisitableCollection<T>
        : System.Collections.Generic.ICollection<T>, System.IComparable
    //-----------------------------
    {
        //-----------------------------
        void Accept(IVisitor<T> visitor); 
        bool IsFixedSize { get; }

        bool IsEmpty { get; }
        bool IsFull { get; }
        //-----------------------------
    }
}
