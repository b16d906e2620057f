using System;
using System.Collections;
using System.IO;
using System.Windows.Forms;
using JALBERIO.Common.Items.Providers;
using JALBERIO.Common.UoM;
using JALBERIO.Skin.Core.UI.Controls.Summary;
using JALBERIO.Utilities.Converters;

namespace JALBERIO.Skin.Core.UI.Controls
{
	/// <summary>
	/// Containts a UI independent Skin instance.
	/// Allows to run a skin dll.
	/// </summary>
	internal class SkinEngine
	{
		private SkinManager mControl;

		private string mFile;
		private SkinBase mSkin;
		private ArrayList mSkinTabs;
		private IDataProvider mProvider;
		private eMeasureSystem mUnitMode;
		private bool mGridHeader;
		private int mPollingInterval;
		private UserControl mActiveTab;
		private bool mHasStarted;

		private InvalidConditionHandler mInvalidConditionHandler;
		private WriteFailedHandler mWriteFailedHandler;
		private ReadFailedHandler mReadFailedHandler;
		private EventHandler mRefreshConsistenciesHandler;

		public enum RunMode
		{
			Normal,
			Test
		}

		/// <summary>
		/// Create a new instance of the SkinEngine.
		/// </summary>
		/// <param name="target">SkinManager which has to receive SkinEngine events.</param>
		internal SkinEngine(SkinManager target)
			: base()
		{
			this.mControl = target;

			this.mInvalidConditionHandler = new InvalidConditionHandler(this.OnConditionsError);
			this.mWriteFailedHandler = new WriteFailedHandler(this.OnWriteFailed);
			this.mReadFailedHandler = new ReadFailedHandler(this.OnReadFailed);
			this.mRefreshConsistenciesHandler = new EventHandler(this.OnConsistencyChanged);

		} //SkinEngine


		/// <summary>
		/// Full path of the assembly containing the skin definition.
		/// </summary>
		internal string File
		{
			get { return this.mFile; }
			set { this.mFile = value; }

		} //File

		/// <summary>
		/// Load the skin file. 
		/// Any exceptions encountered is re-thrown.
		/// </summary>
		/// <param name="mode">Influence the caching handling.
		/// The mode "Test" set <c>SkinBase.IgnoreNoCache</c> to true.</param>
		internal void Start(SkinEngine.RunMode mode)
		{
			if (!System.IO.File.Exists(this.File))
			{
				throw new FileNotFoundException("File not found.", this.File);
			}
			try
			{
				if (this.mSkin != null)
				{
					// Loading a new file over a running skin first unsubscribes and disposes the
					// old one, so no handlers stay attached to the previous skin's editable units.
					this.Stop();
				}

				// The assembly is loaded from a byte array rather than by path, so the runtime
				// holds no handle on the file itself.
				System.Reflection.Assembly skinAssembly = System.Reflection.Assembly.Load(FileConverter.FileToByte(this.File));
				// Every skin file must expose a public type with exactly this full name deriving
				// from SkinBase; a missing type yields null and a wrong base type throws
				// InvalidCastException.
				this.mSkin = (SkinBase)skinAssembly.CreateInstance("JALBERIO.MainSkin");
				if (this.mSkin == null)
				{
					throw new FileLoadException("Invalid Skin assembly", this.File);
				}
				// Set before Init so the caching rule is already in force when the skin
				// initializes and loads its tabs.
				this.mSkin.IgnoreNoCache = (mode == RunMode.Test);

				Init(); //Initialize the skin instance and load all tabs.
				// Set only after Init succeeds, so a failed load leaves Stop to skip the handler
				// removal and the tab cleanup.
				mHasStarted = true;
			}
			catch
			{
				throw;
			}
		} //Start

		/// <summary>
		/// Command source, the skin container.
		/// </summary>
		internal IDataProvider Provider
		{
			get { return mProvider; }
			set { this.mProvider = value; }
		}

		/// <summary>
		/// Gets or Sets the measurement system for variables with unit of measure.
		/// </summary>
		internal eMeasureSystem UnitMode
		{
			get { return this.mUnitMode; }
			set
			{
				this.mUnitMode = value;
				if (this.mSkin != null)
				{
					// Setting the mode before a skin exists only stores the value; Init later
					// copies it into the new skin.
					this.mSkin.Mode = value;
					this.UpdateTabsConsistency();
					this.UpdateSummaryTab();
				}
			}

		} //UnitMode

		/// <summary>
		/// Makes the selected tab active and sets the font for the header.
		/// </summary>
		/// <param name="selectedTab">Tab becoming active.</param>
		internal void SelectTab(UserControl selectedTab)
		{

			// Re-selecting the active tab does nothing, so a summary is refreshed only when the
			// user switches to it.
			if (this.mActiveTab != selectedTab)
			{
				if (selectedTab is SkinTab)
				{
					this.mSkin.Tabs.SelectedTab = ((SkinTab)selectedTab).Tab;
				}
				if (selectedTab is SchedulerUITab)
				{
					this.mSkin.Tabs.SelectedTab = ((SchedulerUITab)selectedTab).Tab;
				}
				if (selectedTab is SummaryTab)
				{
					SummaryTab summary = (SummaryTab)selectedTab;
					// Contents are rebuilt before the page is shown, so it reflects current values
					// and the current unit mode.
					summary.UpdateContents();
					this.mSkin.Tabs.SelectedTab = summary.Tab;
				}

				this.mActiveTab = selectedTab;
				this.mControl.SelectTab(selectedTab);
			}

		} //SelectTab

		/// <summary>
		/// Shows the variable's name rather than its description.
		/// </summary>
		internal bool GridHeader
		{
			get { return this.mGridHeader; }
			set
			{
				this.mGridHeader = value;
				if (this.mSkinTabs != null)
				{
					foreach (object tab in this.mSkinTabs)
					{
						SkinTab skinTab = tab as SkinTab;
						if (skinTab != null)
						{
							skinTab.GridHeader = value;
						}
					}
				}
			}

		} //GridHeader


		/// <summary>
		/// Unloads the skin and all tabs.
		/// </summary>
		internal void Stop()
		{
			// Cleanup runs only after a completed Start or Init, but Wait is always cleared, so an
			// aborted load never leaves the control in its waiting state.
			if (mHasStarted)
			{
				if (this.mSkin != null)
				{
					// Unsubscribed before the tabs are torn down, so status changes raised during
					// disposal cannot call back into AddEnabledTabs.
					this.mSkin.Tabs.TabsStatusChanged -= this.OnTabsStatusChanged;

					foreach (object tab in this.mSkinTabs)
					{
						if (tab is SkinTab)
						{
							SkinTab skinTab = tab as SkinTab;
							skinTab.Clean();
							// Each unsubscription here must match the subscription made when the
							// tab was created; summary and external tabs never subscribed to some
							// events.
							skinTab.Tab.EditableUnit.ConditionsError -= this.mInvalidConditionHandler;
							skinTab.Tab.EditableUnit.WriteFailed -= this.mWriteFailedHandler;
							skinTab.Tab.EditableUnit.ReadFailed -= this.mReadFailedHandler;
							skinTab.Tab.EditableUnit.RefreshConsistencies -= this.mRefreshConsistenciesHandler;

						}
						else if (tab is SummaryTab)
						{
							SummaryTab summaryTab = tab as SummaryTab;
							summaryTab.Clean();
							summaryTab.Tab.EditableUnit.ConditionsError -= this.mInvalidConditionHandler;
							summaryTab.Tab.EditableUnit.ReadFailed -= this.mReadFailedHandler;

						}
						else if (tab is SchedulerUITab)
						{
							SchedulerUITab sTab = tab as SchedulerUITab;
							// Handlers sit on each inner scheduler page, not on the scheduler
							// container, so they are removed page by page.
							foreach (Tab schedTab in sTab.Tab.Tabs)
							{
								schedTab.EditableUnit.ConditionsError -= this.mInvalidConditionHandler;
								schedTab.EditableUnit.WriteFailed -= this.mWriteFailedHandler;
								schedTab.EditableUnit.ReadFailed -= this.mReadFailedHandler;
								schedTab.EditableUnit.RefreshConsistencies -= this.mRefreshConsistenciesHandler;
							}
							sTab.Dispose();
						}
						else if (tab is SkinTabBase)
						{
							SkinTabBase skinTab = tab as SkinTabBase;
							skinTab.Tab.EditableUnit.WriteFailed -= this.mWriteFailedHandler;
							skinTab.Tab.EditableUnit.ReadFailed -= this.mReadFailedHandler;
							skinTab.Dispose();
						}
					}
					this.mSkin.Dispose();
					// Cleared so that UnitMode, PollingInterval and the version getters treat the
					// engine as having no skin loaded.
					this.mSkin = null;
				}
				this.mControl.Clear();
				mHasStarted = false;
			}
			this.mControl.Wait = false;
		} //Stop

		/// <summary>
		/// Updates all variables in the skin and skin tabs with the latest value.
		/// </summary>
		/// <returns></returns>
		internal bool ForceConsistency()
		{
			if (this.mSkin != null)
			{
				// The skin's own result is returned; the per-tab refresh that follows only updates
				// the consistency markers on the tab headers.
				bool result = this.mSkin.Tabs.ForceConsistency();

				this.UpdateTabsConsistency();

				return result;
			}
			throw new InvalidOperationException("Cannot invoke this method without a loaded skin.");

		} //ForceConsistency

		/// <summary>
		/// Specifies the time in milliseconds between data refreshes or inner checks.
		/// The time interval doesn't guarantee the refresh, it represent how soon can happen.
		///	Respects the minimum expire time for the cache if not null.
		/// </summary>
		internal int PollingInterval
		{
			get { return this.mPollingInterval; }
			set
			{
				this.mPollingInterval = value;
				if (this.mSkin != null)
				{
					this.mSkin.PollingInterval = value;
				}
			}

		} //PollingInterval

		/// <summary>
		/// Updates all variables state in the skin tabs.
		/// </summary>
		/// <returns></returns>
		internal bool CheckConsistence()
		{
			if (this.mSkin != null)
			{
				return this.mSkin.Tabs.CheckConsistence();

			}
			throw new InvalidOperationException("Cannot invoke this method without a loaded skin.");

		} //CheckConsistence

		/// <summary>
		/// Gets the loaded skin when available (load done).
		/// </summary>
		internal SkinBase Skin
		{
			get { return this.mSkin; }
			set
			{
				// Assigning a skin replaces the current one; Init then runs with the new instance,
				// so assigning null throws there.
				this.Stop();

				this.mSkin = value;
				this.Init();
				mHasStarted = true;
			}
		}
		/// <summary>
		/// The list of all loaded tabs.
		/// </summary>
		internal ArrayList Tabs
		{
			get { return this.mSkinTabs; }

		} //Tabs

		/// <summary>
		/// Resets the Ignore state for all variables in the whole skin.
		/// </summary>
		internal void ResetIgnoreState()
		{
			// Requires a loaded skin; when none is loaded this throws NullReferenceException.
			foreach (Tab tab in this.mSkin.Tabs)
			{
				tab.EditableUnit.ResetIgnoreState();
			}
		} //ResetIgnoreState

		/// <summary>
		/// Reloads the whole skin and all tabs.
		/// </summary>
		internal void Reload()
		{
			if (this.mSkin != null)
			{
				this.mSkin.Reload();
				// Scheduler pages keep their own state and are reloaded one by one after the skin.
				this.ReloadSchedulers();
			}
		} //Reload

		/// <summary>
		/// The version of the Compiler which produced the skin, if available.
		/// </summary>
		internal Version CompilerVersion
		{
			get
			{
				if (this.mSkin == null) { return null; }
				return this.mSkin.CompilerVersion;
			}

		} //CompilerVersion

		/// <summary>
		/// The version of the skin, if available.
		/// </summary>
		internal Version SkinVersion
		{
			get
			{
				if (this.mSkin == null) { return null; }
				return this.mSkin.SkinVersion;
			}

		} //SkinVersion

		/// <summary>
		/// The author of the skin, if available.
		/// </summary>
		internal string Author
		{
			get
			{
				if (this.mSkin == null) { return null; }
				return this.mSkin.Author;
			}

		} //Author

		public SummaryTabs GetSummaryTabsInternal()
		{
			return new JALBERIO.Skin.Core.UI.Controls.Summary.SummaryTabs(this);
		} //GetSummaryTabsInternal

		#region <<< Private Methods >>>

		/// <summary>
		/// Initializes the skin tabs and makes the first one selected.
		/// </summary>
		private void Init()
		{
			this.mControl.Clear();

			this.mControl.Wait = true;

			// The provider must be assigned before Initialize so the skin has its data source
			// while initializing.
			this.mSkin.Provider = this.Provider;
			this.mSkin.Initialize();
			// A cache minimum of -1 means no minimum; otherwise the polling interval is raised to
			// it. Example: polling 500 ms and cache minimum 2000 ms give 2000 ms, while a cache
			// minimum of 300 ms leaves 500 ms.
			if ((this.Skin.CacheMinimumExpireTime != -1) &&
					(this.Skin.CacheMinimumExpireTime > this.PollingInterval))
			{
				this.mSkin.PollingInterval = this.Skin.CacheMinimumExpireTime;
			}
			else
			{
				this.mSkin.PollingInterval = this.PollingInterval;
			}
			this.mSkin.Mode = this.UnitMode;

			this.LoadTabs();

			// Passing null leaves the choice of the first visible tab to the manager.
			this.mControl.SelectTab(null);

			this.mControl.Wait = false;

		} //Init

		/// <summary>
		/// Creates and initializes all skin tabs. 
		/// Displays only those enabled and sets the first tab active.
		/// </summary>
		private void LoadTabs()
		{
			// Freezing the tab list prevents redraws while tabs are created and listed; it is
			// released at the end, though an exception escaping from here would leave it frozen.
			this.mControl.FreezeTabList = true;
			if (this.mSkinTabs == null)
			{
				this.mSkinTabs = new ArrayList();
			}
			else
			{
				this.mSkinTabs.Clear();
			}

			this.CreateTabs();
			// Consistency is computed before the status subscription, so this first check raises
			// no status handling.
			this.mSkin.Tabs.CheckConsistence();

			//si registra alle modifiche di Attivazione/Disattivazione dei tabs
			//quando un Tab va in Passive ricalcola la CheckConsistence dei tabs 
			//e va a impostare lo stato del bottone degli errori
			this.mSkin.Tabs.TabsStatusChanged += this.OnTabsStatusChanged;

			// Conditions are evaluated before the enabled tabs are listed, because conditions can
			// enable or disable tabs.
			this.mSkin.RefreshConditions();

			this.AddEnabledTabs();

			this.mControl.FreezeTabList = false;

		} //LoadTabs

		/// <summary>
		/// Displays the enabled tab.
		/// </summary>
		private void AddEnabledTabs()
		{
			// Rebuilt from scratch on every call, so a tab that becomes disabled disappears and
			// one that becomes enabled reappears in definition order.
			this.mControl.ClearTabList();
			SkinTab skinTab;
			SummaryTab summaryTab;
			SchedulerUITab schedUITab;
			SkinTabBase skinTabBase;

			foreach (object tab in this.mSkinTabs)
			{
				// SkinTab, SummaryTab and SchedulerUITab are tested before SkinTabBase, so the
				// specific tab types are matched before the general base type.
				skinTab = tab as SkinTab;
				if (skinTab != null)
				{
					if (skinTab.Tab.Enabled)
					{
						this.mControl.AddTab(skinTab);
					}
					continue;
				}
				summaryTab = tab as SummaryTab;
				if (summaryTab != null)
				{
					if (summaryTab.Tab.Enabled)
					{
						this.mControl.AddTab(summaryTab);
					}
					continue;
				}
				schedUITab = tab as SchedulerUITab;
				if (schedUITab != null)
				{
					if (schedUITab.Tab.Enabled)
					{
						this.mControl.AddTab(schedUITab);
					}
					continue;
				}
				skinTabBase = tab as SkinTabBase;
				if (skinTabBase != null)
				{
					if (skinTabBase.Tab.Enabled)
					{
						this.mControl.AddTab(skinTabBase);
					}
					continue;
				}

			}

		} //AddEnabledTabs

		/// <summary>
		/// Creates all tabs from the container definition.
		/// Tab types: Normal, Summary and SchedulerUI
		/// </summary>
		private void CreateTabs()
		{
			// The index counts definition positions, including tabs that fail to load, so each
			// created tab keeps its original position index.
			int cont = 0;
			foreach (Tab tab in this.mSkin.Tabs)
			{
				try
				{
					// The scheduler test comes before the TabModel tests, so a scheduler page is
					// never treated as an embedded or external page.
					if (tab is SchedulerTab)
					{
						SchedulerUITab schedTab = this.CreateSchedulerTab(tab as SchedulerTab, cont);
						mSkinTabs.Add(schedTab);
					}
					else if (tab.TabModel == TabModel.Summary)
					{
						SummaryTab summaryTab = this.CreateSummaryTab(tab, cont);
						mSkinTabs.Add(summaryTab);
					}
					else if (tab.TabModel == TabModel.Standard)
					{
						SkinTab skinTab = this.CreateTab(tab, cont);
						mSkinTabs.Add(skinTab);
					}
					else
					{
						SkinTabBase externalSkinTab = this.LoadExternalSkinTab(tab);
						mSkinTabs.Add(externalSkinTab);
					}
				}
				catch (Exception ex)
				{
					// A failing tab is reported and skipped, so the remaining tabs still load and
					// the list only holds tabs that were created.
					string message = string.Format("Can't create tab {0}, please check definition.\n{1}", tab.Name, ex.Message);
					MessageBox.Show(message, "Loading skin tabs", MessageBoxButtons.OK, MessageBoxIcon.Warning);
				}
				cont++;
			}

		} //CreateTabs

		/// <summary>
		/// Initializes a tab based on specification and adds event handling.
		/// </summary>
		/// <param name="tab">Tab definition.</param>
		/// <param name="tabIndex">Tab position index.</param>
		/// <returns></returns>
		private SkinTab CreateTab(Tab tab, int tabIndex)
		{
			SkinTab skinTab = new SkinTab(tab, tabIndex);
			skinTab.Dock = DockStyle.Fill;
			skinTab.Visible = true;

			skinTab.Tab.EditableUnit.ConditionsError += this.mInvalidConditionHandler;
			skinTab.Tab.EditableUnit.WriteFailed += this.mWriteFailedHandler;
			skinTab.Tab.EditableUnit.ReadFailed += this.mReadFailedHandler;
			skinTab.Tab.EditableUnit.RefreshConsistencies += this.mRefreshConsistenciesHandler;

			skinTab.Start();

			return skinTab;
		} //CreateTab

		private SummaryTab CreateSummaryTab(Tab tab, int tabIndex)
		{
			SummaryTab summaryTab = new SummaryTab(tab, tabIndex);
			summaryTab.Dock = DockStyle.Fill;
			summaryTab.Visible = true;

			summaryTab.Tab.EditableUnit.ConditionsError += this.mInvalidConditionHandler;
			// Summary pages are read-only here, so only condition errors and read failures are
			// forwarded.
			summaryTab.Tab.EditableUnit.ReadFailed += this.mReadFailedHandler;
			return summaryTab;
		} //CreateSummaryTab

		private SchedulerUITab CreateSchedulerTab(SchedulerTab tab, int tabIndex)
		{
			SchedulerUITab schedTab = new SchedulerUITab(tab, tabIndex);

			schedTab.Dock = DockStyle.Fill;
			schedTab.Visible = true;
			foreach (Tab schedulerTab in tab.Tabs)
			{
				schedulerTab.EditableUnit.ConditionsError += this.mInvalidConditionHandler;
				schedulerTab.EditableUnit.WriteFailed += this.mWriteFailedHandler;
				schedulerTab.EditableUnit.ReadFailed += this.mReadFailedHandler;
				schedulerTab.EditableUnit.RefreshConsistencies += this.mRefreshConsistenciesHandler;
			}

			schedTab.Start();

			return schedTab;
		} //CreateSchedulerTab

		private void UpdateTabsConsistency()
		{
			this.mControl.FreezeTabList = true;
			SkinTab tab;
			// Only enabled SkinTab pages get a consistency marker; summary, scheduler and external
			// pages are left as they are.
			foreach (object t in this.mSkinTabs)
			{
				if (t is SkinTab)
				{
					tab = (SkinTab)t;
					
					if (tab.Tab.Enabled)
					{
						tab.Tab.EditableUnit.CheckConsistence();
						this.mControl.SetTabConsistence(tab, tab.Tab.EditableUnit.IsConsistent);
					}
				}
			}
			this.UpdateSummaryTab();

			this.mControl.FreezeTabList = false;

		} //UpdateTabsConsistency

		private void UpdateSummaryTab()
		{
			if (this.mActiveTab is SummaryTab)
			{
				(this.mActiveTab as SummaryTab).UpdateContents();
			}
		} //UpdateSummaryTab

		private void OnConditionsError(object sender, ExceptionArgs e)
		{
			this.mControl.OnConditionsError(sender, e);
		} //OnConditionsError

		private void OnWriteFailed(object sender, ExceptionArgs e)
		{
			this.mControl.OnWriteFailed(sender, e);
		} //OnWriteFailed

		private void OnReadFailed(object sender, ExceptionArgs e)
		{
			this.mControl.OnReadFailed(sender, e);
		} //OnReadFailed

		private void OnConsistencyChanged(object sender, EventArgs e)
		{
			this.UpdateTabsConsistency();
		} //OnConsistencyChanged

		private void OnTabsStatusChanged(object sender, EventArgs e)
		{
			// Consistency is checked again before the visible tab list is rebuilt, and the
			// previously active tab is re-selected if it is still shown.
			this.mSkin.Tabs.CheckConsistence();

			this.mControl.FreezeTabList = true;
			this.AddEnabledTabs();
			this.mControl.TrySelectTab(this.mActiveTab);
			this.mControl.FreezeTabList = false;
		} //OnTabsStatusChanged

		private void ReloadSchedulers()
		{
			foreach (UserControl skinTab in this.Tabs)
			{
				if (skinTab is SchedulerUITab)
				{
					(skinTab as SchedulerUITab).Reload();
				}
			}
		} //ReloadSchedulers

		private SkinTabBase LoadExternalSkinTab(Tab tab)
		{
			SkinTabBase result;
			try
			{
				// A failure to load the plug-in is only reported; CreateTab is still attempted,
				// and if it fails a placeholder tab is used, so a tab object is always returned.
				SkinTabFactory.Load(tab.Assembly);
			}
			catch (Exception exc0)
			{
				MessageBox.Show(exc0.Message, "Load external plug-in", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
			}
			try
			{
				//Tutto ok, la tab viene caricata da assembly
				result = SkinTabFactory.CreateTab(tab.Assembly, this.mSkin, tab);
			}
			catch (Exception exc1)
			{
				//Errore durante il caricamento dell'oggetto
				MessageBox.Show(exc1.Message, "Error loading external Tab plug-in", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				//Viene caricata la tab differita
				result = SkinTabFactory.CreatePlaceholder(this.mSkin, tab);
			}
			// External tabs forward only write and read failures, matching the unsubscriptions
			// done in Stop.
			result.Tab.EditableUnit.WriteFailed += this.mWriteFailedHandler;
			result.Tab.EditableUnit.ReadFailed += this.mReadFailedHandler;

			return result;
		} //LoadExternalSkinTab

		#endregion <<< Private Methods >>>
	} //SkinEngine
}
