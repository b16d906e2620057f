using System;

using JALBERIO.Common.Items;
using JALBERIO.Common.Types;

namespace JALBERIO.Common.Displays.Points
{
    /// <summary>
    /// Common interface for all the items that can be represented in a IStringDataPoint
    /// </summary>
    public interface IStringSource
    {
        /// <summary>
        /// Item name
        /// </summary>
        string Name { get; }

        /// <summary>
        /// Item unique key
        /// </summary>
        string Key { get; }

        /// <summary>
        /// String source type
        /// </summary>
        ePropertyType SourceType { get; }

        /// <summary>
        /// The size (number of chars) of the StringSource
        /// </summary>
        int Length { get; }
    }
}
