/*
 * Describes a comparable date-time point type whose Formats and Separators dictionaries each map
 * integer IDs to strings.
 */
using System;
using System.Collections.Generic;

namespace JALBERIO.Common.Displays.Points
{
    public interface IDateTimePointType : IPointType, IDisplayItem, IComparable
    {
        Dictionary<int, string> Formats { get; }
        Dictionary<int, string> Separators { get; }
    }
}
