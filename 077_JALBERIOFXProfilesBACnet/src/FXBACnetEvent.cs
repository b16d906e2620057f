/*
 * Wraps a logic event so the BACnet profile can treat it as a linkable item. The constructor turns
 * each of the event's states into a state that TypeBuilder builds from its display name and value.
 * Name, key, id and the acknowledgement flag are read live from the wrapped event.
 * FXBACnetItemProperty sets the link flag when the event is assigned to a property, and
 * RelatedItem is set from outside and read back through the interface.
 */
using System;
using System.Collections.Generic;

using FXIf = JALBERIO.FX.Profiles.BACnet.Interfaces;

using JALBERIO.Common.Items;
using JALBERIO.Common.Events;
using JALBERIO.Common.Types;

using Events = JALBERIO.Common.Events;
namespace JALBERIO.FX.Profiles.BACnet
{
    [Serializable]
    class FXBACnetEvent : FXIf.IFXBACnetEvent
    {
        #region Private

        private ILogicEvent _logicEvent;
        private bool        _isLinked;

        /// <summary>
        /// Filled once in the constructor, in the event's state order. The interface hands out this
        /// same list, so changes a caller makes to it show up here.
        /// </summary>
        private List<IState> _states = new List<IState>();

        FXIf.IFXBACnetItem _relatedItem;

        #endregion

        #region Constructor

        internal FXBACnetEvent(ILogicEvent logicEvent)
        {
            _logicEvent = logicEvent;

            foreach (ILogicEventState state in _logicEvent.States)
            {
                _states.Add(TypeBuilder.GetInstance().BuildState(state.DisplayName, state.Value));
            }
        }
        #endregion

        #region Public

        public FXIf.IFXBACnetItem RelatedItem
        {
            get { return _relatedItem; }
            set { _relatedItem = value; }
        }

        internal bool IsLinked
        {
            get { return _isLinked; }
            set { _isLinked = value; }
        }
        #endregion

        #region IFXBACnetItem

        string FXIf.IFXBACnetItem.Name
        {
            get { return _logicEvent.Name; }
        }

        string FXIf.IFXBACnetItem.Key
        {
            get { return _logicEvent.EventKey; }
        }

        bool FXIf.IFXBACnetItem.IsExplicitLinkable
        {
            get { throw new Exception("The method or operation is not implemented."); }
        }

        bool FXIf.IFXBACnetItem.IsLinked
        {
            get { return _isLinked; }
        }
        #endregion

        #region IFXBACnetEvent

        /// <summary>
        /// The event's export index serves as its BACnet id.
        /// </summary>
        int FXIf.IFXBACnetEvent.Id
        {
            get { return _logicEvent.ExportIndex; }
        }


        bool FXIf.IFXBACnetEvent.AckRequired
        {
            get { return _logicEvent.AckRequired; }
        }

        List<IState> FXIf.IFXBACnetEvent.EventStates
        {
            get { return this._states; }
        }

        FXIf.IFXBACnetItem FXIf.IFXBACnetEvent.RelatedItem
        {
            get { return this.RelatedItem; }
        }
	#endregion
    }
}
