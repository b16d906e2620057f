/*
 * Extends ILogicEvent with an identifier and the list of its ILogicEventState states.
 */
using System.Collections.Generic;

namespace JALBERIO.Common.Events
{
    public interface ISystemEvent : ILogicEvent
    {
        #region Properties
        string ID { get; }
        List<ILogicEventState> States { get; }
        #endregion
    }
}
