/*
 * A point type that also carries a set of enum statuses, exposed as AvailableStatuses. The set is
 * stored as passed, not copied, so the caller's changes to it show through here.
 */
using System;
using JALBERIO.Common.Displays.Points;
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.FX.Displays.Points
{
    [Serializable]
    internal class SchedulerPointType : PointType
    {
        private ObservableSet<IEnumStatus> _statuses;

        internal SchedulerPointType(int id, string name, int fwCode, ObservableSet<IEnumStatus> statuses) : base (id, name, fwCode)
        {
            _statuses = statuses;
        }

        public ObservableSet<IEnumStatus> AvailableStatuses
        {
            get
            {
                return _statuses;
            }
        }
    }
}
