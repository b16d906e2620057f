/*
 * A comparable unit with an ID, labels, a description and the quantity it measures.
 */
using System;

namespace JALBERIO.Common.UoM
{
    public interface IBaseUnit : IComparable 
    {
        string ID { get; }
        string Label { get; }
        string FlatLabel { get; }
        string Description { get; }
        IQuantity UnitQuantity { get; }
    }
}
