using System;

namespace JALBERIO.Common.Types
{
    /// <summary>
    /// Metadata for a type: id, priority, scheduler, editing mode, N2 region and factor.
    /// </summary>
    public interface ITypeInfo
    {
        Int32 Id { get; }

        /// <summary>
        /// Priority held as an int.
        /// </summary>
        Int32 Priority { get; }

        String DefaultStates { get; }
        /// <summary>
        /// NoScheduler marks types that have no scheduler.
        /// </summary>
        eSchedulerType SchedulerType { get; }

        eEditingType EditingType { get; }

        /// <summary>
        /// Gets the native N2 region.
        /// </summary>
        /// <value>The native N2 region.</value>
        Int32 N2NativeRegion { get; }

        // Datapoint 's factor
        Byte Factor { get; }

    }
}
