namespace JALBERIO.FX.Displays.UI.Controls
{
    #region Using Directives
    using System.Linq;
    using JALBERIO.Common.Displays;
    using JALBERIO.Common.Collections;
    using JALBERIO.Common.Displays.Buttons;
    #endregion
    #region ApplicationButtonEventArgs
    /// <summary>
    /// Event arguments used to notify subscribers of ApplicationButton events.
    /// </summary>
    public class ApplicationButtonEventArgs : CommandEventArgs
    {
        #region Private Attributes
        // Button that responds to a detent rotation / button press
        IApplicationButton mButton;
        // Button that results from a detent rotation / button press
        IApplicationButton mTargetButton;
        /// <summary>
        /// Null unless built with the task-set constructor; no constructor sets both this and
        /// mApplicationTask.
        /// </summary>
        GenericSet<IApplicationTask> mTaskCollection;
        /// <summary>
        /// Null unless built with the single-task constructor.
        /// </summary>
        IApplicationTask mApplicationTask;
        #endregion

        #region Constructors
        /// <summary>
        /// Constructs a new instance of the ApplicationButtonEventArgs class.
        /// </summary>
        /// <param name="commandType">A <see cref="CommandType"/> containing the command type associated with this event.</param>
        /// <param name="button">A <see cref="IApplicationButton"/> reference to the button on which an action is occuring.</param>
        public ApplicationButtonEventArgs(CommandType commandType, IApplicationButton button)
            : base(commandType)
        {
            // Reached directly or through both task constructors; the command-type-only and
            // application constructors leave the button null.
            mButton = button;
        }

        /// <summary>
        /// Constructs a new instance of the ApplicationButtonEventArgs class.
        /// </summary>
        /// <param name="commandType">A <see cref="CommandType"/> containing the command type associated with this event.</param>
        public ApplicationButtonEventArgs(CommandType commandType)
            : base(commandType)
        {
        }

        /// <summary>
        /// Constructs a new instance of the ApplicationButtonEventArgs class.
        /// </summary>
        /// <param name="commandType">A <see cref="CommandType"/> containing the <see cref="IApplicationButton"/> command type.</param>
        /// <param name="application">A <see cref="IDisplayApplication"/> reference to the application containing the button.</param>
        public ApplicationButtonEventArgs(CommandType commandType, IDisplayApplication application)
            : base(commandType, application)
        {
        }

        /// <summary>
        /// Constructs a new instance of the ApplicationButtonEventArgs class for use with the <see cref="ApplicationTaskManager"/> class.
        /// </summary>
        /// <param name="commandType">A <see cref="CommandType"/> containing the command type associated with this event.</param>
        /// <param name="taskCollection">A <see cref="GenericSet&lt;IApplicationTask&gt;"/> reference to the application button tasks</param>
        /// <param name="associatedButton">A <see cref="IApplicationButton"/> reference to the button on which an action is occuring.</param>
        public ApplicationButtonEventArgs(CommandType commandType,
            GenericSet<IApplicationTask> taskCollection,
            IApplicationButton associatedButton)
            :this(commandType, associatedButton)
        {
            // Assigned after the chained constructor has stored the button; Task stays null with
            // this overload.
            mTaskCollection = taskCollection;
        }

        /// <summary>
        /// Single-task counterpart of the task-set constructor; it chains to the button constructor
        /// first, so Button is stored before Task, and TaskCollection stays null.
        /// </summary>
        public ApplicationButtonEventArgs(CommandType commandType,
            IApplicationTask task,
            IApplicationButton button)
            : this(commandType, button)
        {
            mApplicationTask = task;
        }
        #endregion
        #region Public Methods

        /// <summary>
        /// Registers a target <see cref="IApplicationButton"/> that the rotary or button press should respond to.
        /// </summary>
        /// <remarks> When the <see cref="IApplicationButton"/> class notifies its subscribers, the button's <see cref="CommandType"/> is 
        /// provided to all registered listeners. Using this method to register a target <see cref="IApplicationButton"/> provides a performance
        /// improvement by allowing direct communication between the responding and target buttons.</remarks>
        /// <param name="targetButton"></param>
        public void SetTargetButton(IApplicationButton targetButton)
        {
            // No constructor sets the target; each call replaces the previous one, and passing
            // null clears it.
            mTargetButton = targetButton;
        }

        #endregion

        #region Public Properties

        /// <summary>
        /// Gets the <see cref="IApplicationButton"/> on which an action is occuring.
        /// </summary>
        public IApplicationButton Button
        {
            // Null for events built from the command type alone or with an application.
            get { return mButton; }
        }

        /// <summary>
        /// Gets the <see cref="IApplicationButton"/> that resulted from an action on the notifying button.
        /// </summary>
        public IApplicationButton TargetButton
        {
            // Null until SetTargetButton has been called.
            get { return mTargetButton; }
        }

        /// <summary>
        /// Gets a <see cref="GenericSet&lt;IApplicationTask&gt;"/> reference to application task collection.
        /// </summary>
        public GenericSet<IApplicationTask> TaskCollection
        {
            // Null when no task set was supplied; the single-task case uses Task instead.
            get { return mTaskCollection; }
        }

        /// <summary>
        /// Null unless the single-task constructor was used; check TaskCollection for the
        /// multi-task case.
        /// </summary>
        public IApplicationTask Task
        {
            get { return mApplicationTask; }
        }
        #endregion
    }
    #endregion
}
