/*
 * Describes a cloneable trend entry with an editable display name, its related trend and UoMSI and
 * UoMUS unit strings.
 */
using System;

using JALBERIO.Common.Trends;

namespace JALBERIO.Common.Displays.Trends
{
    public interface IApplicationTrend : ICloneable
    {
        String DisplayName { get; set; }

        ITrend RelatedTrend { get; }

        string UoMSI { get; }

        string UoMUS { get; }
    }
}
