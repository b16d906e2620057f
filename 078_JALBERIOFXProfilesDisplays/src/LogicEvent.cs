/*
 * Wraps logic events and their states for display use. LogicEvent copies the key and export index
 * at construction and forwards most other reads to the wrapped event. It ignores assignments to
 * those forwarded properties except notification priorities, which write through. Its States view
 * hides disabled states, except for system events, whose states are all wrapped in
 * LogicEventState, which passes its enabled flag and treatments through to the original state in
 * both directions.
 */
using JALBERIO.Utilities.Collections.Generics;
using System;
using System.Collections.Generic;
using JALBERIO.Common.Events;
using JALBERIO.Utilities.Generics;

namespace JALBERIO.FX.Profiles.Displays
{
    /// <summary>
    /// Filtered class of an Logic Event version for DP
    /// </summary>
    [Serializable]
    public class LogicEvent : JALBERIO.Common.Events.ILogicEvent
    {
        /// <summary>
        /// The wrapped event; every forwarded read and the NotificationPriorities setter go to it.
        /// </summary>
        private JALBERIO.Common.Events.ILogicEvent _event;
        private string _key;
        private int _exportIndex;

        public LogicEvent(JALBERIO.Common.Events.ILogicEvent evt)
        {
            // Key and export index are snapshots: setting them later changes this wrapper only,
            // not the wrapped event.
            _exportIndex = evt.ExportIndex; 
            _event = evt;

            // File, logic and system events are accepted and take the event's own key; any other
            // type throws InvalidCastException.
            switch (evt.Type)
            {    
                case JALBERIO.Common.Events.eEventType.File:                    
                    _key = _event.EventKey;
                    break;
                case JALBERIO.Common.Events.eEventType.Logic_event:
                    _key = _event.EventKey;
                    break;
                case JALBERIO.Common.Events.eEventType.System_event:
                    _key = _event.EventKey;
                    break;
                default:
                    throw (new InvalidCastException("The event must be Logic or System."));
            }
        }

        
        #region EventFilter Members

        public JALBERIO.Utilities.Collections.Generics.IReadOnlyList<JALBERIO.Common.Events.ILogicEventState> States
        {
            get
            {
                // A new list is built on every read, so each call reflects the wrapped event's
                // states at that moment.
                List<JALBERIO.Common.Events.ILogicEventState> states = new List<JALBERIO.Common.Events.ILogicEventState>();

                //INET-10087.
                if (_event.Type == JALBERIO.Common.Events.eEventType.System_event)
                {
                    //Fill out all _Event.States. Hide nothing.
                    foreach (JALBERIO.Common.Events.ITrendEventState state in _event.States)
                    {
                        // The foreach casts each system event state to ITrendEventState, and
                        // wrapping lets its enabled flag and treatments write through to the
                        // original.
                        LogicEventState state1 = new LogicEventState(state);
                        states.Add(state1);
                    }
                }
                else
                {
                    //Hide from external view a state that is disabled:
                    //only states where IsEnabled==true are copied
                    foreach (JALBERIO.Common.Events.ILogicEventState state in _event.States)
                    {
                        if (state.IsEnabled == true)
                        {
                            states.Add(state);
                        }
                    }
                }

                return new JALBERIO.Utilities.Collections.Generics.ReadOnlyList<JALBERIO.Common.Events.ILogicEventState>(states);
            }
        }

        #endregion


        #region EventFilter Members

        public JALBERIO.Common.Events.INotificationPriority[] NotificationPriorities
        {
            get { return _event.NotificationPriorities; }
            // Unlike most setters here, this one writes through to the wrapped event.
            set { _event.NotificationPriorities = value; }
        }

        public int ExportIndex
        {
            get { return _exportIndex; }
            set { _exportIndex = value; }
        }

        public bool AckRequired
        {
            get { return _event.AckRequired; }
            // Assignments to AckRequired, Broadcast, Name and SendUI are ignored; reads always
            // come from the wrapped event.
            set 
            {  }
        }

        public bool Broadcast
        {
            get { return _event.Broadcast; }
            set 
            { }
        }

        public string EventKey
        {
            get { return _key; }
            set
            { _key = value; }
        }

        public string Name
        {
            get { return _event.Name; }
            set { }
        }

        public bool SendUI
        {
            get { return _event.SendUI; }
            set { }
        }

        public JALBERIO.Common.Events.eEventType Type
        {
            get { return _event.Type; }
        }

        #endregion
    }


    [Serializable]
    public class LogicEventState : NameValueCouple<int, string>, JALBERIO.Common.Events.ILogicEventState
    {
        private JALBERIO.Common.Events.ILogicEventState _state;

        /// <summary>
        /// The base pair receives the state's Name and Value at construction, while the other
        /// members read the wrapped state each time.
        /// </summary>
        public LogicEventState(JALBERIO.Common.Events.ILogicEventState state)
            : base(state.Name, state.Value) 
        {
            _state = state;
        }



        /// <summary>
        /// Not filtered but directly set.
        /// </summary>
        public bool IsEnabled
        {
            get
            {
                return _state.IsEnabled;
            }
            set
            {
                _state.IsEnabled = value;
            }
        }

        /// <summary>
        /// Notifications are also not filtered but directly set.
        /// </summary>
        public JALBERIO.Common.Events.INotifications Treatments
        {
            get
            {
                return _state.Treatments;
            }
            set
            {
                _state.Treatments = value;
            }
        }

        public string DisplayName
        {
            get { return _state.DisplayName; }
            // DisplayName reads through to the wrapped state but ignores assignments.
            set { }
        }

        public override string ToString()
        {
            // Example: Value 2 with DisplayName "On" gives "2, On".
            return _state.Value + ", " + _state.DisplayName;
        }

        public JALBERIO.Common.Types.IState Parse(string value)
        {
            throw new Exception("The method or operation is not implemented.");
        }

        public override string Serialize()
        {
            throw new Exception("The method or operation is not implemented.");
        }
    }
}
