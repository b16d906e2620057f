/*
 * Collects per-container figures: object and room sensor counts, AI and AO channel setups, used
 * AI, AO, DI and DO channels, distinct object summaries and an IFwDimension.
 */
using JALBERIO.Common.Objects;
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.Common.Macro
{
    public interface IContainerElementStatistics
    {
        int NumberOfObjects
        { get; }

        int NumberOfRoomSensors
        { get; }

        IReadOnlyList<IHwObjectSetupInfo> AIChannelSetup
        { get; }

        IReadOnlyList<IHwObjectSetupInfo> AOChannelSetup
        { get; }

        IReadOnlyList<IAppObjectInfo> DistinctObjects
        { get; }

        /// <summary>
        /// Calculate takes no arguments, so it can only work from state the object already holds,
        /// such as what the Increment calls added.
        /// </summary>
        void Calculate();

        /// <summary>
        /// Overloads resolve on the static type: a variable typed IContainerElement binds here even
        /// though it is also an IApplicationElement, while a container held in an
        /// IApplicationElement variable binds to the next overload.
        /// </summary>
        void Increment(IContainerElement oContainerElement);

        void Increment(IApplicationElement oApplicationElement);

        IReadOnlyList<IChannelInfo> UsedAIChannels
        { get;}

        IReadOnlyList<IChannelInfo> UsedAOChannels
        { get;}

        IReadOnlyList<IChannelInfo> UsedDIChannels
        { get;}

        IReadOnlyList<IChannelInfo> UsedDOChannels
        { get;}

        IFwDimension FwDimension
        { get;}
    }
}
