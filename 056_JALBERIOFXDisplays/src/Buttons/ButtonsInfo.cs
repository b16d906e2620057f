using System;
using System.Collections;
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Common.Displays.Buttons;

namespace JALBERIO.FX.Displays.Buttons
{
    /// <summary>
    /// Describes the panel's button capabilities: task limits per press and release, validation
    /// time range and step, and the sets of supported tasks and buttons. The string constants are
    /// the element and attribute names used to read and write this description as XML.
    /// </summary>
    [Serializable]
    public class ButtonsInfo : IButtonsInfo
    {
        /// <summary>
        /// Button info data
        /// </summary>
        public const string BUTTONSINFO_NODE = "ButtonsInfo";

        /// <summary>
        /// Attribute names on the ButtonsInfo node; renaming any of them changes the XML format
        /// that is read and written.
        /// </summary>
        public const string A_BUTTONSINFO_MAX_TASK_ONPRESS = "MaxTaskOnPress";
        public const string A_BUTTONSINFO_MAX_TASK_ONRELEASE = "MaxTaskOnRelease";
        public const string A_BUTTONSINFO_MAX_ITEMS_ON_MULTIPLE_BUTTON = "MaxItemsOnMultipleButton";
        public const string A_BUTTONSINFO_LOWER_VALIDATION_TIME = "LowerValidationTime";
        public const string A_BUTTONSINFO_UPPER_VALIDATION_TIME = "UpperValidationTime";
        public const string A_BUTTONSINFO_VALIDATION_TIME_DELTA = "ValidationTimeDelta";

        /// <summary>
        /// Relative paths under ButtonsInfo for task, hardware button and firmware button entries.
        /// </summary>
        public const string TASKS_NODE = "Tasks/Task";
        public const string A_TASK_ID = "ID";
        public const string A_TASK_FirmwareCode = "FWCode";
        public const string A_TASK_FWTYPECODE ="FWTypeCode";
        public const string A_TASK_NAME = "Name";
        public const string A_TASK_IS_FIXED = "IsFixedTask";

        public const string HWBUTTONS_NODE = "HWButtons/HWButton";
        public const string A_HWBUTTON_ID = "ID";
        public const string A_HWBUTTON_ICON_ID = "IconID";
        public const string A_HWBUTTON_NAME = "Name";
        public const string A_HWBUTTON_SCAN_CODE = "ScanCode";
        public const string A_HWBUTTON_GROUP = "Group";

        public const string FWBUTTONS_NODE = "Buttons/Button";
        public const string A_FWBUTTON_HWBUTTON_ID = "HWButtonID";
        public const string A_FWBUTTON_ALLOW_AUTOREPEAT = "AllowAutoRepeat";
        public const string A_FWBUTTON_DEFAULT_AUTOREPEAT_VALUE = "DefaultAutorepeat";
        public const string A_FWBUTTON_ALLOW_PWD_PROTECTION = "AllowPwdProtection";
        public const string A_FWBUTTON_DEFAULT_TASK_ID = "DefaultTaskID";

        // Button Profile Description XML description

        public const string APD_BUTTONS = "Buttons";
        /// <summary>
        /// Element and attribute names for a button profile's button-to-task assignments.
        /// </summary>
        public const string APD_BUTTON = "Button";
        public const string APD_BUTTON_ID = "ButtonId";
        public const string APD_BUTTON_AUTOREPEAT = "Autorepeat";
        public const string APD_BUTTON_PASSWORD_LEVEL = "PwdLevelId";
        
        public const string APD_BUTTON_TASKS = "Tasks";
        public const string APD_BUTTON_TASK = "Task";
        public const string APD_BUTTON_TASK_ONPRESS = "OnPress";
        public const string APD_BUTTON_TASK_ONRELEASE = "OnRelease";
        public const string APD_BUTTON_TASK_VALIDATION_TIME = "ValidationTime";
        public const string APD_BUTTON_TASK_ID = "TaskId";
        public const string APD_BUTTON_TASK_MANDATORY = "Mandatory";
        public const string APD_BUTTON_TASK_TARGET = "TargetId";

        /// <summary>
        /// The max task on press
        /// </summary>
        private int _maxTaskOnPress;
        /// <summary>
        /// The max task on release
        /// </summary>
        private int _maxTaskOnRelease;
       /// <summary>
       /// The max items on multiple button
       /// </summary>
        private int _maxItemsOnMultipleButton;
        /// <summary>
        /// The lower validation time
        /// </summary>
        private int _lowerValidationTime;
        /// <summary>
        /// The upper validation time
        /// </summary>
        private int _upperValidationTime;
        /// <summary>
        /// The validation time delta
        /// </summary>
        private int _validationTimeDelta;

        /// <summary>
        /// The supported tasks
        /// </summary>
        private ObservableSet<ITask> _supportedTasks;

        /// <summary>
        /// The supported buttons
        /// </summary>
        private ObservableSet<IButton> _buttons;

        /// <summary>
        /// The default button-task associations of the current button profile used for indexing
        /// The key is a string which catenates all buttons, the value is the default task
        /// </summary>
        private Hashtable _defaultAssociations;

        /// <summary>
        /// Initializes a new instance of the <see cref="ButtonsInfo"/> class.
        /// </summary>
        /// <param name="maxTaskOnpress">The max task onpress.</param>
        /// <param name="maxTaskOnRelease">The max task on release.</param>
        /// <param name="maxItemsOnMultipleButton">The max items on multiple button.</param>
        /// <param name="lowerVT">The lower vt.</param>
        /// <param name="upperVT">The upper vt.</param>
        /// <param name="deltaVT">The delta vt.</param>
        /// <param name="supportedTasks">The supported tasks.</param>
        /// <param name="supportedButtons">The supported buttons.</param>
        internal ButtonsInfo(int maxTaskOnpress,
                              int maxTaskOnRelease,
                              int maxItemsOnMultipleButton,
                              int lowerVT, 
                              int upperVT,
                              int deltaVT, 
                              ObservableSet<ITask> supportedTasks,
                              ObservableSet<IButton> supportedButtons
                              )
        {
             // The sets are kept by reference, so changes made through the caller's sets show up
             // here as well.
             _maxTaskOnPress = maxTaskOnpress;
            _maxTaskOnRelease = maxTaskOnRelease;
            _maxItemsOnMultipleButton = maxItemsOnMultipleButton;
            _lowerValidationTime = lowerVT;
            _upperValidationTime = upperVT;
            _validationTimeDelta = deltaVT;
            _supportedTasks = supportedTasks; 
            _buttons = supportedButtons;
        }

        /// <summary>
        /// Gets or sets the max task on press.
        /// </summary>
        /// <value>
        /// The max task on press.
        /// </value>
        public int MaxTaskOnPress
        {
            get { return _maxTaskOnPress; }
            set { _maxTaskOnPress = value; }
        }

        /// <summary>
        /// Gets or sets the max task on release.
        /// </summary>
        /// <value>
        /// The max task on release.
        /// </value>
        public int MaxTaskOnRelease
        {
            get { return _maxTaskOnRelease; }
            set { _maxTaskOnRelease = value; }
        }

        /// <summary>
        /// Gets or sets the max items on multiple button.
        /// </summary>
        /// <value>
        /// The max items on multiple button.
        /// </value>
        public int MaxItemsOnMultipleButton
        {
           get { return _maxItemsOnMultipleButton; }
            set { _maxItemsOnMultipleButton = value; }
        }      

        /// <summary>
        /// Gets or sets the lower validation time.
        /// </summary>
        /// <value>
        /// The lower validation time.
        /// </value>
        public int LowerValidationTime
        {
            get { return _lowerValidationTime; }
            set { _lowerValidationTime = value; }
        }

        /// <summary>
        /// Gets or sets the upper validation time.
        /// </summary>
        /// <value>
        /// The upper validation time.
        /// </value>
        public int UpperValidationTime
        {
            get { return _upperValidationTime; }
            set { _upperValidationTime = value; }
        }
        /// <summary>
        /// Gets or sets the validation time delta.
        /// </summary>
        /// <value>
        /// The validation time delta.
        /// </value>
        public int ValidationTimeDelta
        {
            get { return _validationTimeDelta; }
            set { _validationTimeDelta = value; }
        }
      
        /// <summary>
        /// Gets or sets the supported tasks.
        /// </summary>
        /// <value>
        /// The supported tasks.
        /// </value>
        public ObservableSet<ITask> SupportedTasks
        {
            get { return _supportedTasks; }
            set { _supportedTasks = value; }
        }

        /// <summary>
        /// Gets or sets the supported hw buttons.
        /// </summary>
        /// <value>
        /// The supported buttons.
        /// </value>
        public ObservableSet<IButton> SupportedButtons
        {
            get { return _buttons; }
            set { _buttons = value; }
        }

        /// <summary>
        /// Gets or sets the default hw buttons associations.
        /// </summary>
        /// <value>
        /// The default hw buttons.
        /// </value>
        internal Hashtable DefaultAssociation
        {
            // May be null until a caller assigns it, since the constructor never sets it.
            get { return _defaultAssociations; }
            set { _defaultAssociations = value; }
        }

        /// <summary>
        /// Gets the iTask given the specified ID.
        /// </summary>
        /// <param name="id">The id.</param>
        /// <returns></returns>
        internal ITask GetTask(int id)
        {
            // Returns null when no supported task has the given id.
            return _supportedTasks.Find(xx => xx.Id == id);
        }

        /// <summary>
        /// Gets the buttons.
        /// </summary>
        /// <param name="Ids">The ids.</param>
        /// <returns></returns>
        internal ObservableSet<IButton> GetButtons(string Ids)
        {
            // Ids is a '+' separated list of button ids, for example "3+7" gives the buttons with
            // id 3 and id 7. A part that is not an integer makes int.Parse throw.
            string[] buttons = Ids.Split('+');

            ObservableSet<IButton> result = new ObservableSet<IButton>();

            foreach (string s in buttons)
            {
                // Looks each id up in the supported buttons; an unknown id adds a null entry
                // rather than being skipped.
                result.Add(_buttons.Find(xx => xx.Id == int.Parse(s)));
            }
            return result;
        }
    }
}
