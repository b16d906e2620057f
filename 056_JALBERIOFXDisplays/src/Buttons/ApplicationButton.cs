/*
 * Binds one or more Button objects into an ApplicationButton that holds two observable sets of
 * ApplicationTask, one run on press and one on release. Each ApplicationTask pairs a Task with an
 * optional target, a validation time and a mandatory flag. The button constructors subscribe
 * handlers to each task set's Adding and Removing events. Those handlers cancel an add once a set
 * reaches its cap, and cancel the removal of a mandatory task. Id, Name and IconId join the member
 * buttons' values with "+". ObjectValue flattens a button and its tasks into a pipe-and-brace
 * string.
 */
using System;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Buttons;
using JALBERIO.Common.Displays.Accounts;
using JALBERIO.Utilities.Collections.Generics ;
using JALBERIO.Utilities.Collections ;
using JALBERIO.Utilities.Cloning;


namespace JALBERIO.FX.Displays.Buttons
{
    #region Button
	/// <summary>
	/// A set of more than one button counts as a multiple button, and only a multiple button can be
	/// removed or edited.
	/// </summary>
	[Serializable()]
	public class ApplicationButton : IApplicationButton , IComparable , ICloneable
	{
		#region Fields
		private ILevel _pwdLevel;
		private bool _autorepeat;
        private bool _isMultiple;

		/// <summary>
		/// _isMultiple is computed from this set's Count only in the constructor, so it is not
		/// recomputed when the Buttons setter assigns a new set.
		/// </summary>
		private ObservableSet<IButton> _buttons ;
		private ObservableSet<IApplicationTask> _tasksOnPress;
		private ObservableSet<IApplicationTask> _tasksOnRelease;

		/// <summary>
		/// Each cap is enforced by the matching Adding handler; a cap of 0 cancels every add to
		/// that set.
		/// </summary>
		private int _maxTasksOnPress;
		private int _maxTasksOnRelease;
		#endregion

		/// <summary>
		/// Used by Clone: buttons are cloned in deep mode and task sets in shallow mode, while the
		/// password level is assigned directly from the original.
		/// </summary>
		private ApplicationButton(ApplicationButton original) 
		{
			_autorepeat = original._autorepeat ;
			_isMultiple = original._isMultiple ;
			_buttons = original.Buttons.Clone(eCloningMode.Deep) ;
			_tasksOnPress = original._tasksOnPress.Clone(eCloningMode.Shallow) ;
			_tasksOnRelease = original._tasksOnRelease.Clone(eCloningMode.Shallow);
			_maxTasksOnPress = original._maxTasksOnPress;
			_maxTasksOnRelease = original._maxTasksOnRelease;
			_pwdLevel = original._pwdLevel ;

			// The handlers are subscribed on the cloned sets so the copy enforces the same caps
			// and mandatory-removal rule; both sets share one Removing handler.
			_tasksOnPress.Adding += new EventHandler<NotifyCollectionEventArgs>(this._tasksOnPress_Adding );
			_tasksOnPress.Removing += new EventHandler<NotifyCollectionEventArgs>(this._tasks_Removing );

			_tasksOnRelease.Adding += new EventHandler<NotifyCollectionEventArgs>(this._tasksOnRelease_Adding );
			_tasksOnRelease.Removing += new EventHandler<NotifyCollectionEventArgs>(this._tasks_Removing );
		}

        #region Public
        /// <summary>
        /// Precondition: newButtons must be non-empty, and a lone element must be a Button, or the
        /// as-cast yields null and reading DefaultAutoRepeat throws.
        /// </summary>
        internal ApplicationButton(ObservableSet<IButton> newButtons, ILevel defaultPwdLevel ,int maxOnPress , int maxOnRelease)
		{
            _buttons = newButtons;
            _tasksOnPress = new ObservableSet<IApplicationTask>();
			_tasksOnRelease = new ObservableSet<IApplicationTask>() ;

            // Subscribing before any task is added means the caps apply from the very first add.
            _tasksOnPress.Adding += new EventHandler<NotifyCollectionEventArgs>(this._tasksOnPress_Adding);
			_tasksOnPress.Removing += new EventHandler<NotifyCollectionEventArgs>(this._tasks_Removing);

			_tasksOnRelease.Adding += new EventHandler<NotifyCollectionEventArgs>(this._tasksOnRelease_Adding);
			_tasksOnRelease.Removing += new EventHandler<NotifyCollectionEventArgs>(this._tasks_Removing);

            _pwdLevel = defaultPwdLevel;
			_isMultiple = newButtons.Count > 1 ;
			_maxTasksOnPress = maxOnPress;
			_maxTasksOnRelease = maxOnRelease;
            // A button combination starts with autorepeat off, while a single button takes its own
            // DefaultAutoRepeat.
            if (_isMultiple)
            {
                _autorepeat = false;
            }
            else
            { 
                _autorepeat = (newButtons[0] as Button).DefaultAutoRepeat;
            }
		}

        public ILevel PasswordLevel
		{
			set
			{
				_pwdLevel = value ;
			}
			get
			{
				return _pwdLevel ;
			}
        }

		public bool Autorepeat
		{
			set
            {
				_autorepeat = value ;
			}
			get
			{
				return _autorepeat;
			}
		}

        /// <summary>
        /// The handlers are attached only to the sets built in the constructors, so a set assigned
        /// here carries no cap or mandatory checks from this button.
        /// </summary>
        public ObservableSet<IApplicationTask> TaskOnPress
        {
            set
            {
                _tasksOnPress = value;
            }
            get
            {
                return _tasksOnPress;
            }
        }

        public ObservableSet<IApplicationTask> TaskOnRelease
        {
            set
            {
                _tasksOnRelease = value;
            }
            get
            {
                return _tasksOnRelease;
            }
        }
		#endregion

		#region IButton Members
		public ObservableSet<IButton> Buttons
		{
			set
			{
				_buttons = value;
			}
			get
			{
				return _buttons ;
			}
		}

        /// <summary>
        /// ID starts as null, and concatenating null yields an empty string, so buttons 3 and 7
        /// give "3+7". An empty set returns null, and each element must be a Button or the foreach
        /// cast throws.
        /// </summary>
        public string Id
        {
            get
            {
                string ID = null;
                string separator = "";
                foreach (Button button in _buttons)
                {
                    ID = ID + separator + button.Id;
                    separator = "+";
                }
                return ID;
            }
        }

		/// <summary>
		/// Joined the same way as Id, so buttons named "Up" and "Down" give "Up+Down".
		/// </summary>
		public string Name
		{
			get
			{
                string name = null;
                string separator = "";
                foreach (Button button in _buttons)
                {
                    name = name + separator + button.Name;
                    separator = "+";
                }
                return name;
			}
		}

        /// <summary>
        /// Joins the members' integer icon ids with "+", so icons 4 and 9 give "4+9".
        /// </summary>
        public string IconId
		{
			get
			{
                string iconID = null;
                string separator = "";
                foreach (Button button in _buttons)
                {
                    iconID = iconID + separator + button.IconId;
                    separator = "+";
                }
                return iconID;
			}
        }

        /// <summary>
        /// True only when every member allows protection; a null set gives false and an empty set
        /// gives true.
        /// </summary>
        public bool AllowsPasswordProtection
		{
			get
			{
                if (_buttons == null) return false;

                bool pwd = true;
                foreach (Button button in _buttons)
                {
                    pwd = pwd && button.AllowsPasswordProtection;
                }
                return pwd;
			}
        }

        /// <summary>
        /// Same all-members rule as AllowsPasswordProtection, applied to autorepeat.
        /// </summary>
        public bool AllowsAutorepeat
		{
			get
			{
                if (_buttons == null) return false;

                bool autoRep = true;
                foreach (Button button in _buttons)
                {
                    autoRep = autoRep && button.AllowsAutorepeat;
                }
                return autoRep;
			}
		}

		/// <summary>
		/// A single button is never removable; a multiple button is removable only when neither
		/// task set holds a mandatory task. Each task must be an ApplicationTask for the foreach
		/// cast.
		/// </summary>
		public bool CanBeRemoved
		{
			get
			{
                if (!this.IsMultipleButton)
                    return false;

				bool canBeRemoved = true ;

				foreach (ApplicationTask appTsk in _tasksOnPress)
				{
					if (appTsk.IsMandatory)
					{
						canBeRemoved = false ;
						break;
					}
				}

				if (canBeRemoved)
				{
					foreach (ApplicationTask appTsk in _tasksOnRelease)
					{
						if (appTsk.IsMandatory)
						{
							canBeRemoved = false ;
							break;
						}
					}
				}

                return canBeRemoved;
			}
		}

		/// <summary>
		/// Editability follows exactly the same rule as removal.
		/// </summary>
		public bool IsEditable
		{
			get
			{
				return CanBeRemoved ;
			}
		}

		public bool IsMultipleButton
		{
			get
			{
				return _isMultiple ;
			}
		}

		/// <summary>
		/// Format is Id|level|autorepeat{press tasks}{release tasks}, with task strings placed back
		/// to back. For example, buttons 3 and 7, autorepeat off and one mandatory press task 12
		/// with no target give "3+7|&lt;level&gt;|False{12|0|True|}{}".
		/// </summary>
		internal string ObjectValue
		{
			get
			{
				string _data = this.Id + "|" + _pwdLevel.ToString() + "|" + _autorepeat.ToString()  ;
				_data +="{" ;
				foreach (ApplicationTask task in this._tasksOnPress)
				{
					_data += task.ObjectValue ;
				}
				_data +="}" ;
				_data +="{" ;
				foreach (ApplicationTask task in this._tasksOnRelease)
				{
					_data += task.ObjectValue ;
				}
				_data +="}" ;
				return _data ;
			}
		}

        /// <summary>
        /// Keeps press tasks that are not fixed, do not target an object and whose target ID
        /// matches. Because &amp;&amp; short-circuits, fixed or object tasks are skipped before
        /// Target is read, but any other task needs a non-null Target.
        /// </summary>
        internal ObservableSet<IApplicationTask> GetTasksOnPress(IApplicationTarget target)
        {
            return this._tasksOnPress.FindAll(
                delegate(IApplicationTask tsk)
                {
                    return !tsk.Task.IsFixedTask && tsk.Task.TargetType != TargetTypeEnum.OBJECT && tsk.Target.TargetID == target.TargetID  ;
                });
        }

        /// <summary>
        /// Same filter as GetTasksOnPress, applied to the release set.
        /// </summary>
        internal ObservableSet<IApplicationTask> GetTasksOnRelease(IApplicationTarget target)
        {
            return _tasksOnRelease.FindAll(
                delegate(IApplicationTask tsk)
                {
                    return !tsk.Task.IsFixedTask && tsk.Task.TargetType != TargetTypeEnum.OBJECT && tsk.Target.TargetID == target.TargetID;
                });
        }

		#endregion

        #region Delegates
        /// <summary>
        /// Shared by both task sets: cancelling the event blocks removal of any mandatory task. The
        /// item is expected to be an ApplicationTask.
        /// </summary>
        private void _tasks_Removing(object sender, NotifyCollectionEventArgs args)
		{
			ApplicationTask atask = args.Item as ApplicationTask ;
			if (atask.IsMandatory) 
			{
				args.Cancel = true;
			}
		}

		/// <summary>
		/// The check runs before the item is added, so with a cap of 2 the third add sees Count 2
		/// and is cancelled.
		/// </summary>
		private void _tasksOnRelease_Adding(object sender , NotifyCollectionEventArgs args)
		{
			if (_tasksOnRelease.Count >= _maxTasksOnRelease)
			{
				args.Cancel = true ;
			}
		}

		private void _tasksOnPress_Adding(object sender , NotifyCollectionEventArgs args)
		{
			if (_tasksOnPress.Count >= _maxTasksOnPress)
			{
				args.Cancel = true ;
			}
		}
        #endregion

        #region IComparable Members
        /// <summary>
        /// Returns 0 when the other button has the same number of members and each of its members
        /// is in this set; otherwise it returns -1. It never returns a positive value, so it acts
        /// as an equality test rather than an ordering.
        /// </summary>
        public int CompareTo(object o)
		{
			ApplicationButton button = o as ApplicationButton;
			if (button == null)
				return -1;
			
			if (_buttons.Count != button._buttons.Count)
				return -1;

            foreach (IButton b in button.Buttons)
			{
				if (!_buttons.Contains(b) )
					return -1;
			}
			return 0;
		}

        #endregion

        #region ICloneable Members
        public object Clone()
        {
            return new ApplicationButton(this);
        }
        #endregion
	}
	#endregion
	
    #region ApplicationTask
	/// <summary>
	/// Binds a Task to a target with a validation time, a mandatory flag and an index.
	/// </summary>
	[Serializable()]
	public class ApplicationTask : IApplicationTask, ICloneable , JALBERIO.Common.Displays.Compilers.IDisplayCompilableItem
	{
		#region fields
		private int _validationTime;
		private IApplicationTarget _target;
		private bool _mandatory;

		private ITask _referencedTask;
		private int _datapointIndex ;
		#endregion

		/// <summary>
		/// The referenced task and the target are shared by reference, and Index is left at its
		/// default of 0 in the copy.
		/// </summary>
		private ApplicationTask(ApplicationTask appTsk)
		{
			_mandatory = appTsk._mandatory ;
			_validationTime = appTsk._validationTime ;
			_referencedTask = appTsk._referencedTask;
			_target =appTsk._target ;
		}

		/// <summary>
		/// A new binding starts optional, with no target and a validation time of 0.
		/// </summary>
		internal ApplicationTask(ITask refTask)
		{
			_referencedTask = refTask;
			_mandatory = false ;
			_target = null ;
			_validationTime = 0;
		}

		#region IApplicationTask Members
		/// <summary>
		/// A fixed task yields its Id as text, and an object-targeted task yields "". Any other
		/// task yields the target's CompleteName, so Target must be set. The task name read first
		/// is overwritten in both branches.
		/// </summary>
		public string Name
		{
			get
			{
				if (_referencedTask.IsFixedTask )
				{
					return "" + _referencedTask.Id ;
				}
				string name = _referencedTask.Name ;
				if (this.Task.TargetType == TargetTypeEnum.OBJECT )
				{
					name = "";
				}
				else
				{
					name = _target.CompleteName ;
				}
				return name ;
			}
		}

        /// <summary>
        /// The aplication object that will be the target of the task
        /// </summary>
        public IApplicationTarget Target
        {
            set
            {
                _target = value;
            }
            get
            {
                return _target;
            }
        }

        /// <summary>
        /// The Task to attach to the button
        /// </summary>
        public ITask Task
        {
            get
            {
                return _referencedTask;
            }
            set
            {
                _referencedTask = value;
            }
        }

        public int ValidationTime
        {
            set
            {
                _validationTime = value;
            }
            get
            {
                return _validationTime;
            }
        }

        public bool IsMandatory
        {
            set
            {
                _mandatory = value;
            }
            get
            {
                return _mandatory ;
            }
        }
        
        /// <summary>
        /// Stored in _datapointIndex and left out of ObjectValue.
        /// </summary>
        public int Index
        {
            set
            {
                _datapointIndex = value;
            }
            get
            {
                return _datapointIndex ;
            }
        }

        /// <summary>
        /// Format is taskId|validationTime|mandatory|targetId, where a null task or target leaves
        /// an empty field. For example, task 12 with time 500, mandatory and no target gives
        /// "12|500|True|".
        /// </summary>
        internal string ObjectValue
        {
            get
            {
                return ((_referencedTask != null )?_referencedTask.Id.ToString():"")+ "|" + _validationTime + "|" + _mandatory.ToString() + "|"+((_target!=null)?_target.TargetID:"") ;
            }
        }
        #endregion
        public override string  ToString()
        {
            return "ValidationTime:" + _validationTime + " Mandatory:" + _mandatory + " Task:"  +((_referencedTask != null )?_referencedTask.Id.ToString():"")+ " Target:+"+((_target!=null)?_target.TargetID:"") ;
	    }

        #region ICloneable Members
        public object Clone()
        {
            return new ApplicationTask(this);
        }
        #endregion


    }
	#endregion

    #region Button
    /// <summary>
    /// A single button holding an id, a scan code (exposed as FirmwareCode), a name, a group, an
    /// icon id and capability flags.
    /// </summary>
    [Serializable()]
	public class Button : IButton , IFirmwareItem
	{
		#region fields
		private int _id ;
		private string _name;
		private int _scanCode;
		private int _iconId;
		private int _group ;
		private bool _allowPWDProtection;
		private bool _allowAutorepeat;
        private bool _defaultAutorepeat;
		#endregion

        /// <summary>
        /// All three flags start false and are turned on only through their setters.
        /// </summary>
        internal Button(int id, int code, string name, int group, int iconId)
		{
			_id = id;
			_scanCode = code;
			_name = name;
			_group = group;
			_iconId = iconId ;
			_allowAutorepeat = false;
			_allowPWDProtection = false;
            _defaultAutorepeat = false;
		}

		#region IButton Members
		public int Id
		{
			set
			{
				_id = value;
			}
			get
			{
				return _id;
			}
		}
        
		public string Name
		{
			set
			{
				_name = value;
			}
			get
			{
				return _name;
			}
		}
        
		public int Group
		{
			set
			{
				_group = value;
			}
			get
			{
				return _group;
			}
        }
        
		public int IconId
		{
			set
			{
				_iconId = value;
			}
			get
			{
				return _iconId ;
			}
		}

		public bool AllowsPasswordProtection
		{
			set
			{
				_allowPWDProtection = value;
			}
			get
			{
				return _allowPWDProtection;
			}
        }

		public bool AllowsAutorepeat
		{
			set
			{
				_allowAutorepeat = value;
			}
			get
			{
				return _allowAutorepeat;
			}
        }

		/// <summary>
		/// Read by the ApplicationButton constructor to seed autorepeat for a single-button
		/// binding.
		/// </summary>
		internal bool DefaultAutoRepeat
		{
			set
			{
				_defaultAutorepeat = value;
			}
			get
			{
				return _defaultAutorepeat;
			}
        }

		#endregion

		#region IFirmwareItem Members

		/// <summary>
		/// Reads and writes the scan code passed to the constructor.
		/// </summary>
		public int FirmwareCode
		{
			set
			{
				_scanCode = value;
			}
			get
			{
				return _scanCode;
			}
		}

		#endregion
        public override string ToString()
        {
            return _name;
        }
	}
	#endregion

    #region Task
    [Serializable()]
	public class Task : ITask, IFirmwareTask, IFirmwareItem
	{
		private int _id;
		private string _name ;
		private int _FirmwareCode;
		private TaskTypeEnum _fwTypeCode;
		private bool _isFixedTask ;

		/// <summary>
		/// Name starts null, and _fwTypeCode keeps the enum's default value until FirmwareTypeCode
		/// is set.
		/// </summary>
		internal Task(int Id , int FirmwareCode , bool isFixedTask )
		{
			_id = Id;
			_FirmwareCode = FirmwareCode;
			_isFixedTask = isFixedTask ;
			_name = null;
		}

		#region ITask Members

		public int Id
		{
			set
			{
				_id = value;
			}
			get
			{
				return _id;
			}
		}

		
		public string Name
		{
			set
			{
				_name = value;
			}
			get
			{
				return _name;
			}
		}

		public bool IsFixedTask
		{
			set
			{
				_isFixedTask = value;
			}
			get
			{
				return _isFixedTask ;
			}
		}

		/// <summary>
		/// Any firmware type other than the two target codes maps to NONE. ApplicationTask.Name and
		/// the GetTasksOn filters depend on this mapping.
		/// </summary>
		public TargetTypeEnum TargetType
		{
			get
			{
				switch (_fwTypeCode)
				{
					case TaskTypeEnum.TARGET_DP :
						return TargetTypeEnum.DATAPOINT ;
					case TaskTypeEnum.TARGET_OBJECT :
						return TargetTypeEnum.OBJECT ;
					default :
						return TargetTypeEnum.NONE ;
				}
			}
		}

		#endregion

		#region IFirmwareTask Members

		public int FirmwareCode
		{
			set
			{
				_FirmwareCode = value;
			}
			get
			{
				return _FirmwareCode;
			}
		}

		public TaskTypeEnum FirmwareTypeCode
		{
			set
			{
				_fwTypeCode = value;
			}
			get
			{
				return _fwTypeCode;
			}
		}
		#endregion
        /// <summary>
        /// A fixed task gives just its id, such as "12"; any other task gives "12 (name)", or "12
        /// ()" when the name is null.
        /// </summary>
        public override string ToString()
        {
            string _desc = "" + Id;
            if (!this.IsFixedTask)
            {
                _desc += " ("+Name+")";
            }
            return _desc;
        }
	}
    #endregion
}
