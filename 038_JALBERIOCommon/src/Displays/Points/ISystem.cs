/*
 * Describes a comparable display item with an ID, a name, a Min to Max range and an in-use flag.
 */
using System;

namespace JALBERIO.Common.Displays.Points
{
    public interface ISystem : IDisplayItem, IComparable
    {
        int Id { get; }
        string Name { get; }
        double Max { get; }
        double Min { get; }
        bool InUse { get; }
    }
}
