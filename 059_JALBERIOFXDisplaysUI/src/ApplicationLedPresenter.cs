/*
 * Connects the LED explorer and the LED editor for the display application. Select is the only
 * command the explorer may run: a selected LED is loaded into the editor, and no LED shows the
 * banner. When the editor changes a LED's source, or a page is renamed, the explorer's association
 * display is refreshed.
 */
using System;
using JALBERIO.Common.Displays;
using JALBERIO.FX.Displays.UI.Controls;

namespace JALBERIO.FX.Displays.UI
{
    /// <summary>
    /// LEDs section: shows the LED selected and the conditions that light it.
    /// </summary>
    internal class ApplicationLedPresenter : PresenterBase
    {
        private IDisplayApplication mApplication;
        private IApplicationLedExplorer mExplorer;
        private IApplicationLedEditor mEditor;

        public ApplicationLedPresenter(IDisplayApplication displayApplication, IApplicationLedExplorer explorer, IApplicationLedEditor editor)
        {
            if (displayApplication == null) throw new ArgumentNullException("displayApplication", "Parameter cannot be null.");
            if (explorer == null) throw new ArgumentNullException("explorer", "Parameter cannot be null.");
            if (editor == null) throw new ArgumentNullException("editor", "Parameter cannot be null.");

            mApplication = displayApplication;
            mExplorer = explorer;
            mEditor = editor;

            mExplorer.SetContent(displayApplication);
            mExplorer.PreviewUserCommand += mExplorer_PreviewUserCommand;
            mExplorer.UserCommand += mExplorer_UserCommand;
            mEditor.SetContents(displayApplication);
            mEditor.SourceChanged += mEditor_SourceChanged;
            mEditor.ShowBanner();
        }

        /// <summary>
        /// Suspend and resume are passed only to the explorer; the editor keeps its handlers.
        /// </summary>
        public void SuspendEventHandlers()
        {
            mExplorer.SuspendEventHandlers();
        }

        public void ResumeEventHandlers()
        {
            mExplorer.ResumeEventHandlers();
        }

        /// <summary>
        /// A page renamed changes the text of the LED conditions shown on it.
        /// </summary>
        public void PageRenamed()
        {
            mExplorer.RefreshAssociations();
            mEditor.UpdateAssociationText();
        }

        void mExplorer_PreviewUserCommand(object sender, ApplicationLedEventArgs e)
        {
            // Every other command is left with the CanExecute it arrived with.
            if (e.CommandType == CommandType.Select) e.CanExecute = true;
        }

        void mExplorer_UserCommand(object sender, ApplicationLedEventArgs e)
        {
            if (e.CommandType != CommandType.Select) return;

            // With no LED, the editor just shows its banner and CanExecute is not set.
            if (e.Led == null)
            {
                mEditor.ShowBanner();
                return;
            }
            mEditor.HideBanner();
            mEditor.ApplicationLed = e.Led;
            e.CanExecute = true;
        }

        /// <summary>
        /// A source change in the editor alters what the explorer shows as the LED's associations.
        /// </summary>
        void mEditor_SourceChanged(object sender, EventArgs e)
        {
            mExplorer.RefreshAssociations();
        }

        public override string Name
        {
            get { return "LEDs"; }
        }

        public override void Reload()
        {
            // Reload refills the explorer and puts the editor back behind its banner.
            mExplorer.SetContent(mApplication);
            mEditor.ShowBanner();
        }
    }
}
