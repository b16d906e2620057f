using System.Collections.Generic;

namespace JALBERIO.FX.Displays.Interfaces
{
    /// <summary>
    /// Represents an element that can be used for computing statistics about an applications.
    /// </summary>
    public interface IStatisticInfo : System.IComparable
    {
        /// <summary>
        /// Category groups statistics; Value, MaxValue and Percentage are already formatted as
        /// strings.
        /// </summary>
        string Category { get; }

        string Name { get; }

        string Value { get; }

        string MaxValue { get; }

        string Percentage { get; }

        /// <summary>
        /// Nested statistics that break this entry down further.
        /// </summary>
        IEnumerable<IStatisticInfo> Details { get; }
    }
}
