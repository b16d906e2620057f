using System;
using System.Collections.Generic;

using JALBERIO.BACnet.Core;
using JALBERIO.Common.Types;
using JALBERIO.FX.Profiles.BACnet.Interfaces;

namespace JALBERIO.FX.Profiles.BACnet
{
    /// <summary>
    /// Property that carries a list of states besides its value.
    /// </summary>
    [Serializable]
    public abstract class FXBACnetStatesProperty : FXBACnetProperty, IFXBACnetStatesProperty
    {
        private List<IState> _states = new List<IState>();

        public FXBACnetStatesProperty(BACnetProperty bacnetProp) : base(bacnetProp) { }

        internal void AddState(IState state)
        {
            _states.Add(state);
        }

        /// <summary>
        /// A state's text is what is edited; its value stays.
        /// </summary>
        protected virtual IState BuildChangedState(IState state, string value)
        {
            return TypeBuilder.GetInstance().BuildState(value, state.Value);
        }

        #region IFXBACnetStatesProperty

        void IFXBACnetStatesProperty.ChangeStateValue(IState state, string value)
        {
            int index = _states.IndexOf(state);
            if (index >= 0)
            {
                _states[index] = BuildChangedState(state, value);
            }
        }

        List<IState> IFXBACnetStatesProperty.States
        {
            get { return _states; }
        }
        #endregion
    }

    /// <summary>
    /// State texts of a multi-state value; the value holds the id of the type they were read from.
    /// </summary>
    [Serializable]
    public class StateText : FXBACnetStatesProperty
    {
        public StateText(BACnetProperty bacnetProp) : base(bacnetProp) { }
    }

    /// <summary>
    /// Event parameters: the value holds the time delay, the states the list of values.
    /// </summary>
    [Serializable]
    public class EventParameters : FXBACnetStatesProperty, IFXBACnetEventParamsProperty
    {
        public EventParameters(BACnetProperty bacnetProp) : base(bacnetProp) { }

        int IFXBACnetEventParamsProperty.TimeDelay
        {
            get { return Convert.ToInt32(Value.Value); }
        }
    }

    /// <summary>
    /// Notification priorities, one state a transition of eBACnetPriority (to-offnormal, to-normal) as the
    /// compiler reads them, each starting at the property's default value; each state's value is a priority,
    /// so editing changes the value.
    /// </summary>
    [Serializable]
    public class Priority : FXBACnetStatesProperty
    {
        public Priority(BACnetProperty bacnetProp) : base(bacnetProp)
        {
            foreach (eBACnetPriority transition in Enum.GetValues(typeof(eBACnetPriority)))
                AddState(TypeBuilder.GetInstance().BuildState(transition.ToString(), Convert.ToByte(Value.Value)));
        }

        protected override IState BuildChangedState(IState state, string value)
        {
            return TypeBuilder.GetInstance().BuildState(state.Name, Convert.ToByte(value));
        }
    }
}
