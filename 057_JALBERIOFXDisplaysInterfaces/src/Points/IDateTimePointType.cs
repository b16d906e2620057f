/*
 * Point type mapping format and separator ids to their texts for IDateTimeDataPoint.
 */
using System.Collections.Generic;
using JALBERIO.Common.Items;

namespace JALBERIO.FX.Displays.Interfaces.Points
{
    public interface IDateTimePointType : IPointType
    {
        Dictionary<int, string> Formats { get; }

        Dictionary<int, string> Separators { get; }
    }
}
