/*
 * Describes a comparable display item that reports its category and its order in the menu.
 */
using System;

namespace JALBERIO.Common.Displays.Points
{
    public interface IDisplayItem : IComparable
    {
        DisplayItemCategory CategoryId { get; }
        int OrderInMenu { get; }
    }
}
