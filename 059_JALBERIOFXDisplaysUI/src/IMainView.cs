using System;

namespace JALBERIO.FX.Displays.UI
{
    /// <summary>
    /// Represents a non-modal, floating pane snapped to the left side
    /// of our application MDI container. This pane displays a hierarchical
    /// navigation tree of the various display objects (pages, buttons, leds, etc).
    /// </summary>
    internal interface IMainView
    {
        /// <summary>
        /// Raised when a different item is highlighted in the tree view. 
        /// </summary>
        event EventHandler<SelectionChangedEventArgs> SelectionChanged;

        /// <summary>
        /// Sets/gets the positions of the context sensitive check boxes and
        /// selects the one requested
        /// Given a display area type, sort the other areas to visible
        /// at the top of the 'pop-up'
        /// </summary>
        void SelectContext(AreaType contextType);

        /// <summary>
        /// These flags show or hide each kind of area in the navigation tree.
        /// </summary>
        bool UserAccountsVisible { get; set; }
        bool EnablingConditionsVisible { get; set; }
        bool ButtonsVisible { get; set; }
        bool LedsVisible { get; set; }

        /// <summary>
        /// if event are visible with or without options setting.
        /// </summary>
        bool EventsEnabled { get; set; }
        /// <summary>
        /// Visible is the options setting; EventsEnabled decides whether events are shown at all,
        /// whatever that setting says.
        /// </summary>
        bool EventsVisible { get; set; }

        /// <summary>
        /// if schedulers are visible with or without options setting.
        /// </summary>
        bool SchedulersEnabled { get; set; }
        /// <summary>
        /// Same pairing as events: SchedulersEnabled can override SchedulersVisible.
        /// </summary>
        bool SchedulersVisible { get; set; }

        /// <summary>
        /// if trends are visible with or without options setting.
        /// </summary>
        bool TrendsEnabled { get; set; }
        /// <summary>
        /// Same pairing as events: TrendsEnabled can override TrendsVisible.
        /// </summary>
        bool TrendsVisible { get; set; }
        
        /// <summary>
        /// Cause the application to be recreated with current settings
        /// </summary>
        void ReLoadApplication();
        /// <summary>
        /// Read after the options change to learn whether the user applied them, which decides
        /// whether a reload is needed.
        /// </summary>
        bool ApplyPressed { get; }
    }
}
