using System;
using System.Collections.Generic;
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.Common.Types
{
    /// <summary>
    /// The states of an enumerated type, in the order they were added.
    /// </summary>
    [Serializable]
    public class States : ReadOnlyList<IState>, IStates
    {
        public States()
        { }

        public States(int capacity)
        {
            m_innerList.Capacity = capacity;
        }

        public States(IEnumerable<IState> states)
            : base(states)
        { }

        public void Add(IState state)
        {
            m_innerList.Add(state);
        }

        /// <summary>
        /// Returns null when no state has this name.
        /// </summary>
        public IState GetStateByName(string name)
        {
            return m_innerList.Find(delegate(IState s) { return s.Name == name; });
        }

        /// <summary>
        /// Returns null when no state has this value.
        /// </summary>
        public IState GetStateByValue(int value)
        {
            return m_innerList.Find(delegate(IState s) { return s.Value == value; });
        }

        public IState GetState(int value)
        {
            return GetStateByValue(value);
        }

        /// <summary>
        /// Returns -1 when no state has this name.
        /// </summary>
        public int GetStateValue(string name)
        {
            IState state = GetStateByName(name);
            return (state != null) ? state.Value : -1;
        }

        /// <summary>
        /// Returns null when no state has this value.
        /// </summary>
        public string GetStateName(int value)
        {
            IState state = GetStateByValue(value);
            return (state != null) ? state.Name : null;
        }
    }
}
