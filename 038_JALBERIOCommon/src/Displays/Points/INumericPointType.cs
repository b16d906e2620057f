/*
 * A point type with a map of supported conversion function IDs and a support check by ID.
 */
using System.Collections.Generic;

namespace JALBERIO.Common.Displays.Points
{
    public interface INumericPointType : IPointType
    {
        Dictionary<int, int> SupportedConversionFunctions { get; }

        bool IsSupported(int conversionFunctId);
    }
}
