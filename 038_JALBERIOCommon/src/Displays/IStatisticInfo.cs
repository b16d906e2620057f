using System;
using System.Collections.Generic;

namespace JALBERIO.Common.Displays
{
    /// <summary>
    /// Possible statistic available displayed by the application.
    /// </summary>
    public interface IStatisticInfo : IComparable
    {
        /// <summary>
        /// Each entry is stored as text, and Details allows nested statistics under it.
        /// </summary>
        string Category { get; }

        string Name { get; }

        string Value { get; }

        string MaxValue { get; }

        string Percentage { get; }

        IEnumerable<IStatisticInfo> Details { get; }
    }
}
