using System.Collections.Generic;
using System.Linq;

namespace JALBERIO.Common.Events
{
    /// <summary>
    /// This interface defines the functionalities exposed by the states manipulator that adds, removes
    /// ans load states from a logic IEvent
    /// </summary>
    public interface ILogicEventStatesManipulator
    {
        /// <summary>
        /// Adds a state to the manipulator.
        /// </summary>
        /// <param name="oLogicEventState">The state to be added.</param>
        void AddState(ILogicEventState oLogicEventState);

        /// <summary>
        /// Removes a state from the manipulator.
        /// </summary>
        /// <param name="oLogicEventState">The state to be removed.</param>
        void RemoveState(ILogicEventState oLogicEventState);

        /// <summary>
        /// Loads a list of states into the manipulator.
        /// </summary>
        /// <param name="oStateList">The list of states to be added.</param>
        void LoadStates(IList<ILogicEventState> oStateList);
    }
}
