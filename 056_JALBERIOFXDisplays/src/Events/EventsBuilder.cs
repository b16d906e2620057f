/*
 * Fills the display application's logic-event set from the control application's events. Input
 * events and events whose EventKey is already present are skipped. Each new event gets a
 * display-converted name, account level 0 and priority 1. BuildEvents always ensures the set
 * exists, even when no control events are available, so later code can enumerate it. Events added
 * beyond the display's MaxEvents stay in the set but are hidden.
 */
using JALBERIO.Common.Events;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Events;
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Common.Displays.Accounts;

using JALBERIO.Common.Application.Display;

namespace JALBERIO.FX.Displays.Events
{
  class EventsBuilder
  {
    #region Atttributes

    IReadOnlyList<ILogicEvent>   _ctrlEvents;
    IEventsInfo                  _eventInfo;

    IAccountsInfo                _accountInfo;
    IDisplayApplication          _application;

    #endregion

    internal EventsBuilder(IDisplayApplication     application)
    {
      _application = application;
      // A missing control application leaves _ctrlEvents null, and BuildEvents then only creates
      // the empty set.
      if (application.ControlApplication != null)
        _ctrlEvents  = application.ControlApplication.Events;
      _eventInfo   = application.Display.EventsInfo;

      _accountInfo = application.Display.AccountsInfo;
    }

    internal EventsBuilder(IDisplayApplication            application,
                           IDisplayControlApplication     ctrl)
    {
      _application = application;
      _ctrlEvents  = ctrl.Events;
      _eventInfo   = application.Display.EventsInfo;

      _accountInfo = application.Display.AccountsInfo;
    }

    internal void BuildEvents()
    {
      if (_application.ApplicationLogicEvents == null)
        (_application as DisplayApplication).ApplicationLogicEvents = new ObservableSet<IApplicationLogicEvent>();
      if (_ctrlEvents == null)
        return;
      // Every event created in this pass shares these two levels.
      ILevel priority   = _eventInfo.GetPriority(1);
      ILevel reqAccount = _accountInfo.GetLevel(0);
      // LogicInputEvent entries are skipped; all other control event types become application
      // events.
      foreach (ILogicEvent ctrlEvent in _ctrlEvents)
        if ((ctrlEvent as IEvent).Type != JALBERIO.Common.Events.eEventType.LogicInputEvent)
        {
          if (!IsEventDefined(ctrlEvent))
          {
            string name = (_application.Display.CharactersInfo as CharactersInfo).GetDisplayText(_application.Display, ctrlEvent.Name);
            ApplicationLogicEvent ev = new ApplicationLogicEvent(name,
                                            ctrlEvent, reqAccount, priority, _application as DisplayApplication);
            _application.ApplicationLogicEvents.Add(ev);
            // With MaxEvents 10, the eleventh added event makes Count 11, which is above 10, so it
            // is kept but hidden.
            if (_application.ApplicationLogicEvents.Count > _eventInfo.MaxEvents)
              ev.IsVisible = false;
          }
        }
    }

    /// <summary>
    /// Counts only events whose IsVisible is set, so events hidden by the MaxEvents limit are
    /// excluded.
    /// </summary>
    internal int CountVisibleEvents()
    {
      int count = 0;
      foreach (var ev in _application.ApplicationLogicEvents)
        if (ev.IsVisible)
          ++count;
      return count;
    }
    #region Support

    /// <summary>
    /// Linear search matching on the related control event's EventKey, which keeps repeated builds
    /// from adding duplicates.
    /// </summary>
    bool IsEventDefined(ILogicEvent ctrlEvent)
    {
      return _application.ApplicationLogicEvents.Find(
        delegate(IApplicationLogicEvent ev)
        {
          return (ev as ApplicationLogicEvent).RelatedEvent.EventKey == ctrlEvent.EventKey;
        }) != null;
    }
    #endregion

  }
}
