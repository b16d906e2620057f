/*
 * Adds point, event and trend counts and a UsedSNVTs type list to IContainerElementStatistics, so
 * any instance exposes both sets of figures.
 */
using JALBERIO.Common.Objects;
using JALBERIO.Common.Types;
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.Common.Macro
{
    public interface IApplicationStatistics : IContainerElementStatistics
    {
        int NumberOfVolatilePoints
        { get; }

        int NumberOfPermanentPoints
        { get; }

        int NumberOfStructuredPoints
        { get; }

        int NumberOfArrayPoints
        { get; }

        int NumberOfEvents
        { get; }

        int NumberOfTrends
        { get; }

        ITypeInfoList UsedSNVTs
        { get; }
    }
}
