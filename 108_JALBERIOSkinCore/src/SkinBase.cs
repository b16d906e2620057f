/*
 * Base class for a skin that ties a data provider to a cached DataProxy, a ConditionStore, a
 * SkinImageFactory and the skin's Tabs. Provider must be assigned before any Initialize overload
 * runs, because InitializeInternal throws without it. The Mode and PollingInterval setters throw
 * until Initialize has run. Mode and PollingInterval copy their values into each tab's
 * EditableUnit, going one level down into a SchedulerTab's sub-tabs. Reload and Dispose walk the
 * same tab tree. InitializeInternal also resets state held on the CustomEnumsFactory and
 * EditableUnit types, so the most recently initialized skin decides that state.
 */
using System;
using JALBERIO.Common.Items.Providers;
using JALBERIO.Common.UoM;
using System.Windows.Forms;

namespace JALBERIO.Skin.Core
{
    /// <summary>
    /// SkinBase derived object may be used for regulate each Skin type
    /// </summary>
    public abstract class SkinBase
    {
        private Version mCompilerVersion = new Version(1,0,0,0);
        private Version mSkinVersion = new Version(0,0,0,0);
        /// <summary>
        /// Starts as US; only the Mode setter changes it, and a real change also empties the proxy
        /// cache.
        /// </summary>
        private eMeasureSystem mUnitMode = eMeasureSystem.US;
        /// <summary>
        /// Milliseconds; the default of 3000 is 3 seconds. This field is never pushed into the tabs
        /// by itself; only the PollingInterval setter copies a value to them.
        /// </summary>
        private int mPollInterval = DEF_POLL_INTERVAL;
        private const int DEF_POLL_INTERVAL = 3000;
        /// <summary>
        /// Becomes true only at the end of InitializeInternal; it gates the Mode and
        /// PollingInterval setters.
        /// </summary>
        private bool mInitialized = false;

        private IDataProvider mProvider;
        private ConditionStore mConditionStore;
        private SkinImageFactory mSkinImageFactory;
        private string mAuthor;
        private string mApplicationId;

        /// <summary>
        /// Read only inside InitializeInternal, which copies it to EditableUnit.IgnoreNoCache, so
        /// changing it after Initialize has no effect there until Initialize runs again.
        /// </summary>
        private bool mIgnoreNoCache = false;

        /// <summary>
        /// Provider for dataset
        /// </summary>
        public IDataProvider Provider
        {
            get
            {
                return mProvider;
            }

            // Each assignment builds a new DataProxy in Cache mode, so nothing cached through the
            // previous proxy carries over. The ConditionStore made by an earlier Initialize keeps
            // the proxy it was given until Initialize runs again.
            set
            {
                mProvider = value;
                mProxy = new DataProxy(value);
                mProxy.Mode = ProxyMode.Cache;
            }
        }

        private Tabs mTabs;

        /// <summary>
        /// A list of tabs
        /// </summary>
        public Tabs Tabs
        {
            get
            {
                // Created on first access, so Tabs never returns null and callers need no null
                // check.
                if (mTabs == null)
                {
                    mTabs = new Tabs();
                }

                return mTabs;
            }
        }


        #region public void Dispose ()

        /// <summary>
        /// Dispose method (implementation)
        /// </summary>
        public void Dispose()
        {
            // Every tab is deselected before teardown; Selected writes through to the tab's
            // EditableUnit.Active. For a SchedulerTab only its sub-tabs are deselected, not the
            // scheduler tab itself.
            foreach (Tab tab in Tabs)
            {

                if (!(tab is SchedulerTab))
                {
                    tab.Selected = false;
                }
                else
                {
                    SchedulerTab schedulerTab = (SchedulerTab)tab;
                    foreach (Tab subtab in schedulerTab.Tabs)
                    {
                        subtab.Selected = false;
                    }
                }
            }

            // Tabs.Dispose detaches the collection from the ConditionStore refresh events; the
            // proxy is disposed after that.
            Tabs.Dispose();
            DataProxy.Dispose();
        }
        #endregion

        private DataProxy mProxy;

        /// <summary>
        /// DataProxy object
        /// </summary>
        internal DataProxy DataProxy
        {
            get
            {
                return mProxy;
            }
        }

        #region virtual public void Initialize()

        /// <summary>
        /// Initialize method (Impl)
        /// </summary>
        virtual public void Initialize ()
        {
            // Versions, author and application id keep whatever values they already hold.
            this.InitializeInternal();
        }
        #endregion

        #region virtual public void Initialize(string compilerVersion, string skinVersion, string author)

        /// <summary>
        /// Initialize method (Impl)
        /// </summary>
        virtual public void Initialize(string compilerVersion, string skinVersion, string author)
        {
            // Runs first, so a missing provider throws before any version or author field changes.
            this.InitializeInternal();

            if (compilerVersion != null)
            {
                // Version parses dotted text such as "2.1" into major 2, minor 1. Malformed text
                // throws here, after InitializeInternal has already set mInitialized.
                mCompilerVersion = new Version(compilerVersion);
            }

            if (skinVersion != null)
            {
                mSkinVersion = new Version(skinVersion);
            }

            // Stored as given, including null.
            mAuthor = author;
        }

        #endregion

        #region virtual public void Initialize(string compilerVersion, string skinVersion, string author, string applicationId)

        /// <summary>
        /// Reference implementation (can be overridden in derived class)
        /// </summary>
        virtual public void Initialize(string compilerVersion, string skinVersion, string author, string applicationId)
        {
            // Does the same work as the three-argument overload without calling it, then also
            // stores the application id.
            this.InitializeInternal();

            if (compilerVersion != null)
            {
                mCompilerVersion = new Version(compilerVersion);
            }

            if (skinVersion != null)
            {
                mSkinVersion = new Version(skinVersion);
            }

            mAuthor = author;
            mApplicationId = applicationId;
        }
        #endregion

        #region public eMeasureSystem Mode
        /// <summary>
        /// Measurement mode
        /// </summary>
        public eMeasureSystem Mode
        {
            get
            {
                return mUnitMode;
            }

            set
            {
                if (!mInitialized)
                {
                    throw new InvalidProgramException("Please set this property after invoking Initialize method.");
                }

                // Cached values were fetched in the old unit system, so the cache is dropped only
                // on a real change. Assigning the current mode again keeps the cache.
                if ((value != mUnitMode) && mProxy != null)
                {
                    mProxy.Clear();
                }

                mUnitMode = value;
                if (mProxy != null)
                {
                    // The provider is reached through the proxy, so it is the same object the
                    // Provider setter wrapped.
                    mProxy.Provider.UnitsOfMeasure = value;
                }

                // Each non-scheduler tab gets the new unit. A SchedulerTab's own EditableUnit is
                // skipped and only its direct sub-tabs are updated.
                foreach (Tab tab in this.Tabs)
                {
                    if (!(tab is SchedulerTab)) {
                        tab.EditableUnit.Unit = value;
                    } else {
                        SchedulerTab schedulerTab = (SchedulerTab)tab;
                        foreach (Tab subtab in schedulerTab.Tabs) {
                            subtab.EditableUnit.Unit = value;
                        }
                    }
                }
            }
        }
        #endregion

        #region public int PollingInterval
        /// <summary>
        /// Polling Interval (ms unit)
        /// </summary>
        public int PollingInterval
        {                       
            get
            {
                return mPollInterval;
            }

            set
            {
                if (!mInitialized)
                {
                    throw new InvalidProgramException("Please set this property after invoking Initialize method.");
                }

                // The value is not range-checked; zero or negative numbers are stored and passed
                // on to the tabs unchanged.
                mPollInterval = value;

                foreach (Tab tab in this.Tabs)
                {
                    if (!(tab is SchedulerTab))
                    {
                        tab.EditableUnit.PollingInterval = value;
                    }
                    else
                    {
                        SchedulerTab schedulerTab = (SchedulerTab)tab;
                        foreach (Tab subtab in schedulerTab.Tabs)
                        {
                            subtab.EditableUnit.PollingInterval = value;
                        }
                    }
                }
            }
        }
        
        #endregion

        #region internal eMeasureSystem SkinMode

        /// <summary>
        /// Skin's unit mode
        /// </summary>
        internal eMeasureSystem SkinMode
        {
            get
            {
                return mUnitMode;
            }
        }
        #endregion

        #region protected ConditionStore ConditionStore

        /// <summary>
        /// ConditionStore object
        /// </summary>
        protected ConditionStore ConditionStore
        {
            get
            {
                return mConditionStore;
            }
        }
        #endregion

        #region protected SkinImageFactory SkinImageFactory

        /// <summary>
        /// SkinImageFactory object
        /// </summary>
        protected SkinImageFactory SkinImageFactory
        {
            get
            {
                return mSkinImageFactory;
            }
        }
        #endregion

        #region public void Reload()
        /// <summary>
        /// Reload editable units
        /// </summary>
        public void Reload()
        {
            // Clear the Cache .. 
            DataProxy.Clear();

            // reload the tabs ..
            foreach (Tab tab in Tabs)
            {
                // Sub-tabs are reloaded first. Unlike the Mode and PollingInterval loops, the
                // SchedulerTab's own EditableUnit is then reloaded too, by the check below, when
                // it has one.
                if (tab is SchedulerTab)
                {
                    SchedulerTab schedulerTab = (SchedulerTab)tab;
                    foreach (Tab subtab in schedulerTab.Tabs)
                    {
                        // Tabs without an EditableUnit are skipped rather than dereferenced.
                        if (subtab.EditableUnit != null)
                        {
                            subtab.EditableUnit.Reload();
                        }
                    }
                }

                if (tab.EditableUnit != null)
                {
                    tab.EditableUnit.Reload();
                }
            }
        }
        #endregion

        /// <summary>
        /// Skin version
        /// </summary>
        public Version SkinVersion
        {
            get
            {
                return mSkinVersion;
            }
        }

        /// <summary>
        /// Compiler Version
        /// </summary>
        public Version CompilerVersion
        {
            get
            {
                return mCompilerVersion;
            }
        }

        /// <summary>
        /// Author of the skin
        /// </summary>
        public string Author
        {
            get
            {
                return mAuthor;
            }
        }

        #region private void InitializeInternal()

        /// <summary>
        /// Internal implementation of Initialize method
        /// </summary>
        private void InitializeInternal()
        {
            // Precondition shared by every Initialize overload: Provider must be set, otherwise a
            // NullReferenceException with this message is thrown.
            if (Provider == null)
            {
                throw new NullReferenceException("Please assign a valid provider before invoking this method.");
            }

            // Each Initialize call makes a fresh store that reads through the current proxy.
            // Tabs.Initialize below subscribes to its refresh events.
            mConditionStore = new ConditionStore();
            mConditionStore.Channel = DataProxy;
            mSkinImageFactory = new SkinImageFactory();

            // The converters of a skin loaded before were bound to its provider.
            CustomEnumsFactory.Clear();
            // Cleared first, then bound to this skin's provider.
            CustomEnumsFactory.Provider = Provider;
            // Hooks the new store's BeginRefresh and EndRefresh events so the collection can raise
            // TabsStatusChanged after a refresh.
            Tabs.Initialize(mConditionStore);

            // Set through the type name, so this value is shared with every EditableUnit, not only
            // the ones in this skin.
            EditableUnit.IgnoreNoCache = IgnoreNoCache;

            // Set last: if anything above throws during a first Initialize, the setters that need
            // initialization keep refusing.
            mInitialized = true;
        }
        #endregion

        /// <summary>
        /// Unique Application Guid 
        /// </summary>
        public string ApplicationId
        {
            get
            {
                return mApplicationId;
            }
        }


        /// <summary>
        /// Cache variable ignore notification
        /// </summary>
        public bool IgnoreNoCache
        {
            get
            {
                return mIgnoreNoCache;
            }
            set
            {
                mIgnoreNoCache = value;
            }

        }


        /// <summary>
        /// The proxy exists only after Provider has been assigned; before that the property returns
        /// -1.
        /// </summary>
        public int CacheMinimumExpireTime
        {
            get
            {
                if (mProxy != null)
                {
                    return mProxy.ChacheMinimumExpireTime;
                }
                else
                {
                    return -1;
                }
            }
        }


        #region public void RefreshConditions ()
        /// <summary>
        /// Refreshes the condition store contents
        /// </summary>
        public void RefreshConditions()
        {
            // The store is null until Initialize runs, so calling this earlier does nothing.
            if (this.ConditionStore != null)
            {
                this.ConditionStore.Refresh();
            }
        }
        #endregion

    }
}
