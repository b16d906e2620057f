/*
 * Models one folder of a display application: it owns an observable set of pages and a set of
 * inactive buttons, and keeps its menu name registered as a text entry in the application's
 * language set. Page add and remove events drive the bookkeeping. An added page gets a sequential
 * "P" ID, a language text index when virtual, point labels, a back-reference to the folder and, in
 * variable-list folders, a numeric name suffix. A removed page has its LED conditions, button
 * tasks, point labels and type counters undone. Copies rebuild the page set with fresh handlers,
 * and IsToExport consults sibling folders, LEDs and buttons of the owning application to decide
 * whether the folder is exported.
 */
using System;
using System.Collections.Generic;

using JALBERIO.Common.Displays.Pages;
using JALBERIO.Common.Displays;
using JALBERIO.Utilities.Cloning;
using JALBERIO.Common.Displays.Accounts;
using JALBERIO.Common.Displays.Buttons;
using JALBERIO.Common.Displays.Leds;
using JALBERIO.Common.Displays.Folders;
using JALBERIO.Common.Displays.Points;
using JALBERIO.Common.Displays.Compilers;
using JALBERIO.Common.Utilities;
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Utilities.Collections;
using JALBERIO.Common.Displays.Schedulers;
using JALBERIO.FX.Displays.Pages;
using JALBERIO.FX.Displays.Points;
using JALBERIO.FX.Displays.Leds;
using JALBERIO.FX.Displays.Buttons;

namespace JALBERIO.FX.Displays.Folders
{
	[Serializable()] public class Folder : IFolder, ICloneable, ICompilableFolder, ICompile, IActivableItem, IDisplayCompilableItem, IApplicationDependentItem
	{
		#region Attributes

		string _name;
		string _menuName;

		int _menuNameUTID;
		bool _isVisibleInMenu;
		/// <summary>
		/// Next number handed out by GetFreePageID; starting at 1 makes the first page "P1".
		/// </summary>
		int _nextPageID = 1;
		ILevel _pwdLevel;
		IFolderType _type;
		ObservableSet<IPage> _pages;
		ObservableSet<IButton> _inactiveButtons;
        bool _isActive = true;
		string _id;
		DisplayApplication _appl;
		/// <summary>
		/// Context-table offset, "FFFF" until SetOffset stores one.
		/// </summary>
		string _contextTableOffset;
		int _folderIndex;
		bool _isVirtual;

		/// <summary>
		/// Menu position, seeded in the public constructor with the display's MaxFolders and
		/// exposed through OrderInMenu.
		/// </summary>
		private int _orderInList;

		#endregion

		#region Constructors

		/// <summary>
		/// Copy constructor used by Copy and Clone. The menu-name text index is reset to 0, so the
		/// copy owns no language entry until SetMenuNameUTId or the MenuName setter gives it one;
		/// until then GetOffset(Language) throws. Inactive buttons are always deep-cloned, whatever
		/// the mode.
		/// </summary>
		private Folder(Folder folder, eCloningMode mode)
		{
			_name = folder._name;
			_orderInList = folder._orderInList;
			_menuName = folder._menuName;
			_menuNameUTID = 0;
			_isVisibleInMenu = folder._isVisibleInMenu;
			_pwdLevel = folder._pwdLevel;
			_type = folder._type;

			_inactiveButtons = folder._inactiveButtons.Clone(eCloningMode.Deep);
			_id = folder._id;
			_appl = folder._appl;
			_isVirtual = folder._isVirtual;

			// Must run after _type is assigned, because ClonePages reads _type.Id to decide which
			// page handlers to attach.
			ClonePages(folder, mode);	
		}

		internal Folder(string name, string menuName, IFolderType type, bool isVisibleInMenu, ILevel defaultPassword, DisplayApplication appl)
		{
			_name = name;
			_isVisibleInMenu = isVisibleInMenu;
			_isVirtual = type.IsVirtual;

			_type = type;
			_pwdLevel = defaultPassword;

			_pages = new ObservableSet<IPage>();
			_inactiveButtons = new ObservableSet<IButton>();

			_appl = appl;

			// Only variable-list folders get the cancelable before-add and before-remove checks;
			// pages of other folder types are added or removed unconditionally.
			if( _type.Id == FolderTypeEnum.VariableList )
			{
				_pages.Adding += new EventHandler<NotifyCollectionEventArgs>(_pages_BeforeAdding);
				_pages.Removing += new EventHandler<NotifyCollectionEventArgs>(_pages_BeforeRemoving);
			}

			_pages.Added += new EventHandler<NotifyCollectionEventArgs>(_pages_Added);
			_pages.Removed += new EventHandler<NotifyCollectionEventArgs>(_pages_Removed);
			
			_contextTableOffset = "FFFF";

			// Goes through the property rather than the field so the name is registered in the
			// language set; with _menuNameUTID still 0 the setter always takes its branch.
			MenuName = menuName;

			_orderInList = _appl.Display.FoldersInfo.MaxFolders;
		}

		#region FOLDER LIST

		/// <summary>
		/// Decides whether the folder is exported: visible with at least one active page, or a
		/// HomeLockOn folder, with per-type overrides below.
		/// </summary>
		public bool IsToExport()
		{
			// && binds tighter than ||, so a HomeLockOn folder is true here whatever its
			// visibility or page count.
			bool rVal = _isVisibleInMenu && (CountActivePages > 0) || (Type.Id == FolderTypeEnum.HomeLockOn);

			switch( Type.Id )
			{
				case FolderTypeEnum.ListWeekScheduler:
				case FolderTypeEnum.ListAnnuallScheduler:
				case FolderTypeEnum.ListDayScheduler:
				case FolderTypeEnum.ListExcScheduler:
				case FolderTypeEnum.ListHolScheduler:
					// Scheduler sub-lists follow the menu visibility of the ListScheduler folder
					// and are false when no such folder exists.
					IFolder wkScheduler = _appl.Folders.Find
															(
																delegate(IFolder cont)
																{
																	return cont.Type.Id == FolderTypeEnum.ListScheduler;
																}
															   );
					rVal = false;
					if( wkScheduler != null )
					{
						rVal = wkScheduler.IsVisibleInMenu;
					}
					break;

				case FolderTypeEnum.ListPoles:
				case FolderTypeEnum.ListThresholds:
					// Pole and threshold lists follow the visibility of the
					// ListUserConfigurationCostants folder in the same way.
					IFolder ctrlAndDetTables = _appl.Folders.Find
															(
																delegate(IFolder cont)
																{
																	return cont.Type.Id == FolderTypeEnum.ListUserConfigurationCostants;
																}
															   );
					rVal = false;
					if( ctrlAndDetTables != null )
					{
						rVal = ctrlAndDetTables.IsVisibleInMenu;
					}
					break;

				default:
                    // An otherwise unexported folder is still exported when it is referenced: by
                    // the first condition of an application LED, or by a press or release task
                    // target, whose ID begins with this folder's ID (a prefix match, not
                    // equality).
                    if( !rVal )
                    {
                        foreach( IApplicationLed led in _appl.ApplicationLeds )
                        {
                            if( led.LedConditions.Count > 0 && led.LedConditions[0].Source != null && led.LedConditions[0].Source.SourceID.StartsWith( this._id ) )
                            {
                                rVal = true;
                                break;
                            }
                        }
                        if( !rVal )
                        {
                            foreach( IApplicationButton appButton in _appl.ApplicationButtons )
                            {
                                foreach( IApplicationTask appTask in appButton.TaskOnPress )
                                {
                                    if( appTask.Target != null && appTask.Target.TargetID.StartsWith( this._id ) )
                                    {
                                        rVal = true;
                                        break;
                                    }
                                }
                                // The inner break leaves only the press-task loop; this check
                                // skips the release tasks once a match is found.
                                if( !rVal )
                                {
                                    foreach( IApplicationTask appTask in appButton.TaskOnRelease )
                                    {
                                        if( appTask.Target != null && appTask.Target.TargetID.StartsWith( this._id ) )
                                        {
                                            rVal = true;
                                            break;
                                        }
                                    }
                                }

                            }
                        }
                    }
					break;
			}

			return rVal;
		}

		#endregion

		#endregion

		#region Properties

		public string Name
		{
			get { return _name; }
			set
			{
				if( value != _name )
				{
					_name = value;
				}
			}
		}

		/// <summary>
		/// The getter refreshes the cached name from the master language when an index exists. The
		/// setter runs when the text changes or no index is held yet: it releases the old index,
		/// then adds the text and stores the index returned.
		/// </summary>
		public string MenuName
		{
			get
			{
				string rVal = _menuName;

				if( _menuNameUTID > 0 )
				{
					rVal = _appl.Languages.GetMasterLanguage()[_menuNameUTID].Text;
					_menuName = rVal;
				}

				return rVal;
			}
			set
			{
				if( value != _menuName || _menuNameUTID == 0 )
				{
					_menuName = value;
					( _appl.Languages as Languages.ApplicationLanguageSet ).RemoveTextByIndex( _menuNameUTID, value );
					_menuNameUTID = ( _appl.Languages as Languages.ApplicationLanguageSet ).AddTextAndGetIndex( value, _appl );
				}
			}
		}

		/// <summary>
		/// Hiding a folder that holds a text index releases that entry and zeroes the index; in
		/// every other case the current menu name is added to the language set and its index
		/// stored.
		/// </summary>
		public bool IsVisibleInMenu
		{
			get { return _isVisibleInMenu; }
			set
			{
				_isVisibleInMenu = value;
				if( !value && _menuNameUTID != 0 )
				{
					( _appl.Languages as Languages.ApplicationLanguageSet ).RemoveTextByIndex( _menuNameUTID, "§§§" );
					_menuNameUTID = 0;
				}
				else
				{
					_menuNameUTID = ( _appl.Languages as Languages.ApplicationLanguageSet ).AddTextAndGetIndex( _menuName, _appl );
				}
			}
		}

		public ILevel PasswordLevel
		{
			get { return _pwdLevel; }
			set { _pwdLevel = value; }
		}

		public IFolderType Type
		{
			get { return _type; }
		}

		/// <summary>
		/// A Schedulers folder counts scheduler kinds, not pages: one each for annual, daily and
		/// weekly when at least one active scheduler of that kind exists, so the result is 0 to 3
		/// (two active weekly schedulers and nothing else gives 1). Any other folder counts its
		/// pages whose IsActive is true.
		/// </summary>
		public virtual int CountActivePages
		{
			get
			{
				int cont = 0;

				if( _type.Id == FolderTypeEnum.Schedulers )
				{
					IApplicationScheduler scheduler = _appl.ApplicationSchedulers.Find(delegate(IApplicationScheduler sched)	{ return sched.IsActive && sched.Type.Id == PointTypeEnum.AnnuallySchedulerN;  });

					if( scheduler != null )
						cont++;

					scheduler = _appl.ApplicationSchedulers.Find(delegate(IApplicationScheduler sched) { return sched.IsActive && sched.Type.Id == PointTypeEnum.DailySchedulerN; });

					if( scheduler != null )
						cont++;

					scheduler = _appl.ApplicationSchedulers.Find(delegate(IApplicationScheduler sched) { return sched.IsActive && sched.Type.Id == PointTypeEnum.WeeklySchedulerN; });

					if( scheduler != null )
						cont++;
				}
				else
				{
					foreach( IActivableItem active in this.Pages )
					{
						if( active.IsActive )
							cont++;
					}
				}

				return cont;
			}
		}

		public ObservableSet<IPage> Pages
		{
			get { return _pages; }
		}

		public ObservableSet<IButton> InactiveButtons
		{
			get { return _inactiveButtons; }
		}

		public bool IsVirtual
		{
			get { return _isVirtual; }
		}

		public int OrderInMenu
		{
			get { return _orderInList; }
			set { _orderInList = value; }
		}

		#endregion

		#region Methods

		#region Public

		public IFolder Copy(eCloningMode mode)
		{
			return new Folder(this, mode);
		}
		
		#endregion

		#region Internal 

		internal string ID
		{
			get { return _id; }
			set { _id = value; }
		}

		internal int MenuNameUTId
		{
			get { return _menuNameUTID; }
		}

		#endregion

		#endregion

		#region IClonable Members

		public object Clone()
		{
			return new Folder(this, eCloningMode.Deep);
		}

		#endregion

		#region ICompile Members

		/// <summary>
		/// Language offsets come from the master-language text at the menu-name index and throw a
		/// DisplayException when there is no index; Context returns the stored offset; any other
		/// table gives "FFFF".
		/// </summary>
		public string GetOffset(eDBTableType type)
		{
			if( type == eDBTableType.Language )
			{
				if( _menuNameUTID > 0 )
				{
					IUserText text = _appl.Languages.GetMasterLanguage()[_menuNameUTID];
					
					ICompile _text = (ICompile)text;
					return _text.GetOffset(eDBTableType.Language);
				}

				throw new DisplayException( "The folder name: " + _menuName + " is not present in language table." );
			}

			if( type == eDBTableType.Context )
			{
				return _contextTableOffset;
			}

			return "FFFF";
		}

		/// <summary>
		/// Only the Context offset is stored; any other table type is ignored.
		/// </summary>
		public void SetOffset(eDBTableType type, string offset)
		{
			if( type == eDBTableType.Context )
				_contextTableOffset = offset;
		}

		#endregion

		/// <summary>
		/// Returns one past the highest numeric suffix after the last "_" among Com3000 page names,
		/// e.g. "Page_3" and "Page_7" give 8, and no Com3000 pages give 1. A name that does not
		/// parse is written to the console and skipped.
		/// </summary>
		internal int GetNextPageIndex()
		{
			int currMax = 0;

			foreach( IPage page in _pages )
			{
				if( page.Type.Id == PageTypeEnum.Com3000 )
				{
					try
					{
						int pos = page.Name.LastIndexOf("_");
						string subPageName = page.Name.Substring(pos+1);
						int index = int.Parse(subPageName);
						if( index > currMax ) currMax = index;
					}
					catch(Exception ex)
					{
						System.Console.WriteLine("DisplayApplication.NextFoldersIndex Error: " + ex.Message);
					}
				}
			}

			return currMax+1;
		}

		internal void SetNextPageID(int id)
		{
			_nextPageID = id;
		}

		internal void SetInactiveBtns(ObservableSet<IButton> buttons)
		{
			_inactiveButtons = buttons;
		}

		internal void SetMenuNameUTId(int id)
		{
			_menuNameUTID = id;
		}

		/// <summary>
		/// Hands out "P" plus the counter and advances it, so 1 yields "P1" and the next call
		/// yields "P2".
		/// </summary>
		internal string GetFreePageID()
		{
			string freePageID = "P" + _nextPageID;
			_nextPageID++;
			return freePageID;
		}

		/// <summary>
		/// Rebuilds the page set with the same handler wiring as the public constructor, then
		/// clones each source page into it. Every page must be a Page, because of the cast.
		/// </summary>
		private void ClonePages(Folder copy, eCloningMode mode)
		{
			int max = 0;

			_pages = new ObservableSet<IPage>();

			if( _type.Id == FolderTypeEnum.VariableList )
			{
				_pages.Adding += new EventHandler<NotifyCollectionEventArgs>(_pages_BeforeAdding);
				_pages.Removing += new EventHandler<NotifyCollectionEventArgs>(_pages_BeforeRemoving);
			}

			_pages.Added += new EventHandler<NotifyCollectionEventArgs>(_pages_Added);
			_pages.Removed += new EventHandler<NotifyCollectionEventArgs>(_pages_Removed);

			// Adding fires _pages_Added, which gives the clone a fresh ID and, in variable-list
			// folders, appends a suffix to its name. The ID and name are therefore read before the
			// add, and the name is restored after it.
			foreach( Page page in copy._pages )
			{
				Page clonedPage = (Page)page.Copy(mode);
				string id = clonedPage.ID;
				string name = clonedPage.Name;
				// IDs are expected to be "P" followed by an integer, e.g. "P5" gives 5.
				int pos = int.Parse(id.Substring(1));
				if( pos > max )
					max = pos;

				_pages.Add(clonedPage);
				clonedPage.Name = name;
			}

			// Moves the counter past the highest source ID, so later pages cannot reuse any copied
			// ID.
			SetNextPageID(max + 1);
		}

		/// <summary>
		/// Writes the page's current name into the master-language entry at the page's text index.
		/// </summary>
		internal void _page_NameChanged(object sender, EventArgs e)
		{
			Page page = sender as Page;
			_appl.Languages.GetMasterLanguage()[page.NameUTId].Text = page.Name;
		}
		/// <summary>
		/// Runs after a page is in the set: the ID is assigned first, the folder link is set next,
		/// and the variable-list name suffix is applied last.
		/// </summary>
		private void _pages_Added(object sender, NotifyCollectionEventArgs args)
		{
			Page page = args.Item as Page;
			page.ID = GetFreePageID();

			if( page.IsVirtual )
			{
				int index = (_appl.Languages as Languages.ApplicationLanguageSet).AddTextAndGetIndex(page.Name, _appl);
				page.SetNameUTId(index);
			}

			if (page.Type.Id == PageTypeEnum.Com3000)
			{
				foreach (InfoPoint info in page.Points)
				{
					page.SetPointLabels(info);
				}
			}

			page.SetFolder(this);

			if( _type.Id == FolderTypeEnum.VariableList )
				this._updatePageName(page);
		}

		/// <summary>
		/// Appends "_" and the index computed by the application for this folder to the page name.
		/// </summary>
		private void _updatePageName(IPage page)
		{
			int pageIndex = _appl.GetNextPageIndex(this);
			page.Name = page.Name + "_" + pageIndex;
		}

		/// <summary>
		/// Same result as the parameterless overload, but for any folder, with suffix parsing
		/// delegated to Display.GetNextIndex.
		/// </summary>
		internal int GetNextPageIndex(IFolder f)
		{
			int currMax = 0;

			foreach( IPage page in f.Pages )
			{
				if( page.Type.Id == PageTypeEnum.Com3000 )
				{
					int index = Display.GetNextIndex(page.Name);
					if( index > currMax ) currMax = index;
				}
			}

			return currMax + 1;
		}
		/// <summary>
		/// Removes from each application LED the condition that GetCondition reports for the page,
		/// if any.
		/// </summary>
		internal void RemoveLedConditionOnPage(Page page)
		{
			foreach( ApplicationLed led in _appl.ApplicationLeds )
			{
				ILedCondition cond = led.GetCondition( page );
				if( cond != null )
					led.LedConditions.Remove(cond);
			}
		}

		/// <summary>
		/// For each application button, removes the press and release tasks that refer to the page.
		/// </summary>
		internal void RemoveButtonTasksOnPage(Page page)
		{
			foreach( ApplicationButton button in _appl.ApplicationButtons )
			{
				ObservableSet<IApplicationTask> list = button.GetTasksOnPress(page);
				if( list != null )
				{
					foreach( IApplicationTask task in list )
						button.TaskOnPress.Remove(task);
				}

				list = button.GetTasksOnRelease(page);
				if( list != null )
				{
					foreach( IApplicationTask task in list )
						button.TaskOnRelease.Remove(task);
				}
			}
		}
		/// <summary>
		/// Undoes what was set up for the page: LED conditions and button tasks that point to it,
		/// point labels and per-type counters, and, for virtual pages, its language text entry and
		/// index.
		/// </summary>
		private void _pages_Removed(object sender, NotifyCollectionEventArgs args)
		{
			Page page = args.Item as Page;

			RemoveLedConditionOnPage(page);
			RemoveButtonTasksOnPage(page);

			foreach( InfoPoint info in page.Points )
			{
				page.ClearPointLabels(info);
				_appl.DecCounter(info.Type);
			}

			if( page.IsVirtual )
			{
				(_appl.Languages as Languages.ApplicationLanguageSet).RemoveTextByIndex(page.NameUTId, "");
				page.SetNameUTId(0);
			}
		}

		void _pages_BeforeRemoving(object sender, NotifyCollectionEventArgs args)
		{
			if( !_type.AllowsPageAddOrRemove )
			{
				args.Cancel = true;
			}
		}

		/// <summary>
		/// Cancels the add when the folder type forbids it or the set is full, e.g. a maximum of 4
		/// pages with 4 already present.
		/// </summary>
		void _pages_BeforeAdding(object sender, NotifyCollectionEventArgs args)
		{
			if( !_type.AllowsPageAddOrRemove || _pages.Count >= _type.MaxPagesInFolder )
			{
				args.Cancel = true;
			}
		}

		public int Index
		{
			get { return _folderIndex; }
			set { _folderIndex = value; }
		}

        #region IActivableItem Members

		public bool IsActive
		{
			get { return _isActive; }
			set { _isActive = value; }
		}

		#endregion

		#region IApplicationDependentItem Members

		/// <summary>
		/// Rebinds the folder and each of its pages to the given application; the as-cast stores
		/// null when app is not a DisplayApplication.
		/// </summary>
		public void SetApplication(IDisplayApplication app)
		{
			_appl = app as DisplayApplication;

			foreach( IApplicationDependentItem item in _pages )
			{
				item.SetApplication(app);
			}
		}

		#endregion
	}
}
