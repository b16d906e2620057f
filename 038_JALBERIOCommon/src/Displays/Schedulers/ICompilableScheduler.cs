/*
 * Describes a compilable scheduler tied to an application, exposing whether it is alternate and
 * its set of statuses.
 */
using System;

using JALBERIO.Common.Displays.Compilers;
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Common.Displays.Points;

namespace JALBERIO.Common.Displays.Schedulers
{
    public interface ICompilableScheduler : ICompile, IApplicationRelatedItem
    {
        Boolean IsAlternate { get; }

        ObservableSet<IEnumStatus> Statuses { get; }
    }
}
