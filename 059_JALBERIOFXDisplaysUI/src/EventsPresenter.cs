/*
 * Presenter that binds the application's logic events to an events editor. The constructor checks
 * and stores both arguments, then fills the editor with the events, the password levels and the
 * display. Reload repeats that same fill from the stored application. HasErrors defers to the
 * editor, and UpdateAccountLevels asks the editor to resync its account levels.
 */
using System;
using JALBERIO.Common.Displays;
using JALBERIO.FX.Displays.UI.Controls;

namespace JALBERIO.FX.Displays.UI
{
    /// <summary>
    /// Events section: the logic events of the application in the events editor.
    /// </summary>
    internal class EventsPresenter : PresenterBase
    {
        private IDisplayApplication mApplication;
        private IEventsEditor mEditor;

        public EventsPresenter(IDisplayApplication displayApplication, IEventsEditor editor)
        {
            // The editor is checked first, so when both arguments are null the exception names
            // editor.
            if (editor == null) throw new ArgumentNullException("editor", "Parameter cannot be null.");
            if (displayApplication == null) throw new ArgumentNullException("displayApplication", "Parameter cannot be null.");

            mApplication = displayApplication;
            mEditor = editor;
            editor.SetContents(displayApplication.ApplicationLogicEvents, displayApplication.AvailablePasswordLevels, displayApplication.Display);
        }

        public override bool HasErrors
        {
            get { return mEditor.HasErrors; }
        }

        public override string Name
        {
            get { return "Events"; }
        }

        public override void Reload()
        {
            mEditor.SetContents(mApplication.ApplicationLogicEvents, mApplication.AvailablePasswordLevels, mApplication.Display);
        }

        public override void UpdateAccountLevels()
        {
            mEditor.SyncronizeAccountLevels();
        }
    }
}
