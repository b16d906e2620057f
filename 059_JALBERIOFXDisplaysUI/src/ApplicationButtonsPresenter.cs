/*
 * Connects the button explorer, the application-button editor and an optional button selector to
 * the display application's button list. Add opens the selector dialog and builds one application
 * button from the buttons chosen. Remove takes a button out of the list, and Select loads a button
 * into the editor. Editor status and task changes write the autorepeat and password level back to
 * the selected button.
 */
using System;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Buttons;
using JALBERIO.FX.Displays.UI.Controls;
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.FX.Displays.UI
{
    /// <summary>
    /// Buttons section: adds and removes application buttons and edits the one selected.
    /// </summary>
    internal class ApplicationButtonsPresenter : PresenterBase
    {
        private IDisplayApplication mApplication;
        private IButtonExplorer mExplorer;
        private IApplicationButtonEditor mEditor;
        /// <summary>
        /// May be null, since the constructor does not check it; in that case Add is refused in
        /// PreviewUserCommand.
        /// </summary>
        private IButtonSelector mSelector;
        /// <summary>
        /// Taken once from the builders pool and shared with the editor.
        /// </summary>
        private IApplicationButtonBuilder mBuilder;
        private IApplicationButton mSelectedButton;

        public ApplicationButtonsPresenter(IDisplayApplication displayApplication, IButtonExplorer explorer, IApplicationButtonEditor editor, IButtonSelector selector)
        {
            if (displayApplication == null) throw new ArgumentNullException("displayApplication", "Parameter cannot be null.");
            if (explorer == null) throw new ArgumentNullException("explorer", "Parameter cannot be null.");
            if (editor == null) throw new ArgumentNullException("editor", "Parameter cannot be null.");

            mApplication = displayApplication;
            mExplorer = explorer;
            mEditor = editor;
            mSelector = selector;
            mBuilder = mApplication.BuildersPool.GetBuilder<IApplicationButtonBuilder>();

            mExplorer.SetContent(displayApplication);
            mExplorer.PreviewUserCommand += mExplorer_PreviewUserCommand;
            mExplorer.UserCommand += mExplorer_UserCommand;

            mEditor.SetContents(displayApplication, mBuilder);
            mEditor.StatusChanged += mEditor_StatusChanged;
            // Task changes go through the same handler as status changes.
            mEditor.TasksChanged += mEditor_StatusChanged;
            mEditor.ShowBanner();
        }

        public void SuspendEventHandlers()
        {
            mExplorer.SuspendEventHandlers();
        }

        public void ResumeEventHandlers()
        {
            mExplorer.ResumeEventHandlers();
        }

        void mExplorer_PreviewUserCommand(object sender, ApplicationButtonEventArgs e)
        {
            if (e.CommandType == CommandType.Add) e.CanExecute = (mSelector != null);
            // Only a button whose CanBeRemoved is true may be removed.
            if (e.CommandType == CommandType.Remove) e.CanExecute = (e.Button != null && e.Button.CanBeRemoved);
            if (e.CommandType == CommandType.Select) e.CanExecute = true;
        }

        void mExplorer_UserCommand(object sender, ApplicationButtonEventArgs e)
        {
            switch (e.CommandType)
            {
                case CommandType.Add:
                    mSelector.SetContent(mApplication);
                    // Clears any earlier choice before the dialog opens.
                    mSelector.SelectedButtons = null;
                    // On any result other than OK, nothing is built and CanExecute stays as it
                    // came.
                    if (mSelector.ShowDialog() == System.Windows.Forms.DialogResult.OK)
                    {
                        // The chosen buttons are copied into a new set, which the builder turns
                        // into one application button.
                        ObservableSet<IButton> buttons = new ObservableSet<IButton>();
                        foreach (IButton button in mSelector.SelectedButtons)
                            buttons.Add(button);
                        IApplicationButton applicationButton = mBuilder.CreateApplicationButton(buttons);
                        mApplication.ApplicationButtons.Add(applicationButton);
                        e.SetTargetButton(applicationButton);
                        e.CanExecute = true;
                    }
                    break;

                case CommandType.Remove:
                    mApplication.ApplicationButtons.Remove(e.Button);
                    e.SetTargetButton(e.Button);
                    e.CanExecute = true;
                    break;

                case CommandType.Select:
                    Select(e.Button);
                    e.CanExecute = true;
                    break;
            }
        }

        private void Select(IApplicationButton button)
        {
            // Cleared while the editor loads, so a status event raised meanwhile finds no button
            // and returns; it is set again only after EndInit.
            mSelectedButton = null;
            if (button == null)
            {
                mEditor.ResetContents();
                mEditor.ShowBanner();
                return;
            }

            mEditor.BeginInit();
            mEditor.HideBanner();
            mEditor.SetApplicationButton(button);
            mEditor.SetButtonName(button.Name);
            mEditor.AssociatedButtons = button.Buttons;
            // An existing button's associated buttons are shown but cannot be chosen again.
            mEditor.SetButtonsChoiceEnabled(false);
            mEditor.AutoRepeat = button.Autorepeat;
            mEditor.SetAutoRepeatVisible(button.AllowsAutorepeat);
            // The level control shows only on displays that support passwords, and it is editable
            // only for buttons that allow password protection.
            mEditor.SetAccountLevelVisible(mApplication.Display.SupportsPasswords);
            mEditor.SetAccountLevelEnabled(button.AllowsPasswordProtection);
            mEditor.AccountLevel = button.PasswordLevel;
            mEditor.TaskOnPress = button.TaskOnPress;
            mEditor.TaskOnRelease = button.TaskOnRelease;
            mEditor.EndInit();
            mSelectedButton = button;
        }

        void mEditor_StatusChanged(object sender, EventArgs e)
        {
            // Only Autorepeat and PasswordLevel are written back here; the explorer entry is then
            // refreshed.
            if (mSelectedButton == null) return;
            mSelectedButton.Autorepeat = mEditor.AutoRepeat;
            mSelectedButton.PasswordLevel = mEditor.AccountLevel;
            mExplorer.UpdateSelectedItem(mSelectedButton);
        }

        public override bool HasErrors
        {
            get { return mEditor.HasErrors; }
        }

        public override string Name
        {
            get { return "Buttons"; }
        }

        public override void Reload()
        {
            mExplorer.SetContent(mApplication);
            mEditor.ResetContents();
            mEditor.ShowBanner();
        }

        /// <summary>
        /// Passes a change of account levels on to the editor so its level choices follow.
        /// </summary>
        public override void UpdateAccountLevels()
        {
            mEditor.SyncronizeAccountLevels();
        }
    }
}
