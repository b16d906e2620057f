/*
 * Presenter that ties a languages explorer and a languages editor to one display application. The
 * constructor checks and stores all three, fills both views and subscribes to the explorer's
 * preview and command events. From then on the explorer's previews decide whether a command may
 * run, and UserCommand carries out removals. After a removal, Update or Reload, the editor is
 * given the current language list through SetLanguages.
 */
using System;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Languages;
using JALBERIO.FX.Displays.UI.Controls;

namespace JALBERIO.FX.Displays.UI
{
    /// <summary>
    /// Languages section: adds and removes the languages of the application.
    /// </summary>
    internal class LanguagesPresenter : PresenterBase
    {
        private IDisplayApplication mApplication;
        private ILanguagesExplorer mExplorer;
        private ILanguagesEditor mEditor;

        public LanguagesPresenter(IDisplayApplication displayApplication, ILanguagesExplorer explorer, ILanguagesEditor editor)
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
            mEditor.SetContent(displayApplication, displayApplication.Languages);
        }

        /// <summary>
        /// Shows the languages again, after an import.
        /// </summary>
        public void Update()
        {
            mExplorer.UpdateContents();
            mEditor.SetLanguages(mApplication.Languages);
        }

        void mExplorer_PreviewUserCommand(object sender, LanguageEventArgs e)
        {
            // Remove is allowed only for a non-null language that is not the master, and Select is
            // always allowed; any other command type keeps the CanExecute it arrived with.
            if (e.CommandType == CommandType.Remove) e.CanExecute = (e.Language != null && !e.Language.IsMaster);
            if (e.CommandType == CommandType.Select) e.CanExecute = true;
        }

        void mExplorer_UserCommand(object sender, LanguageEventArgs e)
        {
            // The removal happens here, keyed by LanguageID, and the editor is refreshed
            // afterwards so it no longer lists the removed language.
            if (e.CommandType == CommandType.Remove && e.Language != null)
            {
                mApplication.Languages.RemoveLanguage(e.Language.LanguageID);
                e.CanExecute = true;
                mEditor.SetLanguages(mApplication.Languages);
            }
        }

        public override string Name
        {
            get { return "Languages"; }
        }

        public override void Reload()
        {
            mExplorer.SetContent(mApplication);
            mEditor.SetLanguages(mApplication.Languages);
        }
    }
}
