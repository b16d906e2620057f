using System;
using System.ComponentModel;
using JALBERIO.Common.Collections;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Accounts;
using JALBERIO.Common.Displays.Buttons;

namespace JALBERIO.FX.Displays.UI.Controls
{
    /// <summary>
    /// Thisnterface is exposed by the controls able to handle an <see cref="IApplicationButton"/> in its
    /// completeness.
    /// </summary>
    /// <remarks>
    /// ApplicationButtons are  a powerful way to send out information to a device and provides users an
    /// effective way to access a device's interface to issue device commands.A Button Item is made up
    /// the "physical" components of the button (its colours and caption), the resultant function specified
    /// by the custom application, and a method to access that application.
    /// </remarks>
    public interface IApplicationButtonEditor : IEditor,ISupportInitialize, IContentReplace
    {
        #region Action members

        #region Information members 
	
        /// <summary>
        /// This method is used to set the contents of user interface.
        /// </summary>
        /// <param name="application">The  <see cref="IDisplayApplication"/> we are editing.</param>
        /// <param name="applicationButtonBuilder">The <see cref="IApplicationButtonBuilder"/> related to the contents of user interface.</param>
        void SetContents(IDisplayApplication application, IApplicationButtonBuilder applicationButtonBuilder);
	
        /// <summary>
        /// Gets / sets the the available <see cref="IButton"/>.
        /// </summary>
        GenericSet<IButton> AssociatedButtons
        {
            // Setting this replaces the whole set of associated buttons. AssociatedButtonsChanged
            // reports the change.
            get;
            set;
        }

        #region State 
		
        /// <summary>
        /// This method is used to enable or disable the associationn of the buttons.
        /// </summary>
        /// <param name="value">The value to set.</param>
        void SetButtonsChoiceEnabled(bool value);
		
        /// <summary>
        /// Gets/Sets the flag that indicates if user has activated the autorepetat feature.
        /// </summary>
        bool AutoRepeat
        {
            // This reflects the user's choice for the auto-repeat feature. SetAutoRepeatVisible
            // only controls whether the option is shown.
            get;
            set;
        }

        /// <summary>
        /// This  method is used to set the value that indicates if autorepeat features user interface is visible.
        /// </summary>
        /// <param name="value">The value to set.</param>
        void SetAutoRepeatVisible(bool value);

        /// <summary>
        /// Sets the value that indicates if user can change the button AccountLevel.
        /// </summary>
        /// <param name="value">The value to set.</param>
        void SetAccountLevelEnabled(bool value);

        /// <summary>
        /// Sets the value that indicates if user has an option to modify account level on a button.
        /// </summary>
        /// <param name="value">The value to set.</param>
        void SetAccountLevelVisible(bool value);

        /// <summary>
        /// Gets/Sets the selected account level.
        /// </summary>
        ILevel AccountLevel
        {
            // This should be one of the levels kept in step by SyncronizeAccountLevels.
            get;
            set;
        }

        #endregion
		
        #region Events 
        /// <summary>
        /// Raised when the status of sub user interface changes.
        /// </summary>
        event System.EventHandler StatusChanged;

        /// <summary>
        /// Raised when available tasks are changed.
        /// </summary>
        event System.EventHandler TasksChanged;

        /// <summary>
        ///  Raised when assocaited button/s are changed.
        /// </summary>
        event System.EventHandler AssociatedButtonsChanged;

        /// <summary>
        /// Raised when the user choose changes in tasks user interface.
        /// </summary>
        event System.EventHandler SelectedTaskChanged;

        #endregion

        #endregion
        #region Init member
		
        /// <summary>
        /// Gets/Sets the available tasks to be executed on button press.
        /// </summary>
        GenericSet<IApplicationTask> TaskOnPress
        {
            // The press and release task collections are kept separately. Each one corresponds to
            // a TaskType value in the tree.
            get;
            set;
        }

        /// <summary>
        /// Gets/Sets the available tasks to be executed on button release.
        /// </summary>
        GenericSet<IApplicationTask> TaskOnRelease
        {
            get;
            set;
        }

        #region State 
		
        /// <summary>
        /// Resets user interfce to its initial state.
        /// </summary>
        void ResetContents();

        #endregion
		
        #endregion
        #region Action members

        #region Sub User control 

        /// <summary>
        /// This method is used to force validations of tasks subcontrol.
        /// </summary>
        void ValidateTasks();
		
        #endregion
		

        /// <summary>
        /// This method is used to inizialize button caption.
        /// </summary>
        /// <param name="name">The button caption.</param>
        void SetButtonName(string name);

        /// <summary>
        /// This method is used to syncronize the available account level with the selected one.
        /// </summary>
        void SyncronizeAccountLevels();

        /// <summary>
        /// Gets the value that indicates if choosen options are correct.
        /// </summary>
        bool HasErrors { get; }

        /// <summary>
        /// This method is used to select a navigation item in a <see cref="ITasksNavigation"/> space control.
        /// </summary>
        /// <param name="task">The task to select.</param>
        void SelectTask(IApplicationTask task);

        /// <summary>
        /// Gets the selected Task Navigation space control selected item.
        /// </summary>
        IApplicationTask SelectedTask
        {
            // This property is read-only. Use SelectTask to change the selection.
            get;
        }

        /// <summary>
        /// This method is used to set the <see cref="IApplicationButton"/> being edited in
        /// order to show its tasks when "Show tasks" is invoked.
        /// </summary>
        /// <param name="button">The button being edited.</param>
        void SetApplicationButton(IApplicationButton button);
        #endregion
        #endregion

    }
}
