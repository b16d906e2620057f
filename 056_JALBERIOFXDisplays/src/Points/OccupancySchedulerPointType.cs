/*
 * A scheduler point type that keeps, beside the statuses given to its base type, a set of groups
 * exposed through AvailableGroups.
 */
using JALBERIO.Common.Displays.Points;
using JALBERIO.Common.Types;
using JALBERIO.Utilities.Collections.Generics;
using System;

namespace JALBERIO.FX.Displays.Points
{
    [Serializable()]
    internal class OccupancySchedulerPointType: SchedulerPointType
    {
        #region Fields

        private ObservableSet<IEnumStatus> _groups;

        #endregion

        #region Constructors

        /// <summary>
        /// The groups set is kept as passed, with no copy made here.
        /// </summary>
        internal OccupancySchedulerPointType(int id, string name, int fwCode, ObservableSet<IEnumStatus> statuses, ObservableSet<IEnumStatus> groups)
            : base(id, name, fwCode, statuses)
        {
            _groups = groups;            
        }

        #endregion

        #region ISchedulerPointType Members

        public ObservableSet<IEnumStatus> AvailableGroups
        {
            get 
            { 
                return _groups;
            }
        }

        
        #endregion
    }
}
