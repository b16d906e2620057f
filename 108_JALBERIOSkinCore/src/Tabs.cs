/*
 * Holds a skin's Tab objects in a typed CollectionBase and reports, once per condition-store
 * refresh, whether any tab's Enabled state changed. Add subscribes to each tab's EnabledChanged
 * event, which sets mHasChanged. Initialize hooks the store's BeginRefresh and EndRefresh events,
 * which reset and then test that flag to raise TabsStatusChanged. Selection and the consistency
 * checks also run through this collection, with selection reaching into SchedulerTab sub-tabs.
 */
using System;

namespace JALBERIO.Skin.Core
{
    public class Tabs : System.Collections.CollectionBase
    {
        public event EventHandler TabsStatusChanged;

        #region public void Add(Tab tab)
        /// <summary>
        /// Add new tab to list
        /// </summary>
        /// <param name="tab">Tab to add</param>
        public void Add(Tab tab)
        {
            // Duplicates are not rejected; adding the same tab twice stores it twice and
            // subscribes twice. This is harmless for the handler, which only sets a flag.
            InnerList.Add(tab);
            tab.EnabledChanged += new EventHandler(OnEnabledChanged);
        }
        #endregion

        #region public new JALBERIO.Skin.Core.Tab this[int index]
        /// <summary>
        /// Gets a tab instance
        /// </summary>
        public new Tab this[int index]
        {
            get
            {
                // An index outside the list throws from the underlying ArrayList.
                return (Tab)InnerList[index];
            }
        }
        #endregion

        #region public Tab SelectedTab

        /// <summary>
        /// Gets the selected tab
        /// </summary>
        public Tab SelectedTab
        {
            get
            {
                // Returns the first top-level tab whose EditableUnit is active, or null if none
                // is. Sub-tabs inside a SchedulerTab are not searched.
                foreach (Tab tab in InnerList) 
                {
                    if (tab.Selected)
                    {
                        return tab;
                    }
                }

                return null;
            }

            set
            {
                // Leaves exactly the given tab selected and deselects all others; assigning null
                // deselects everything. For a SchedulerTab only its sub-tabs are compared, and the
                // scheduler tab's own selection is left untouched.
                foreach (Tab tab in InnerList)
                {
                    if (tab is SchedulerTab)
                    {
                        SchedulerTab schedulerTab = (SchedulerTab)tab;
                        foreach (Tab subtab in schedulerTab.Tabs)
                        {
                            subtab.Selected = (subtab == value);
                        }
                        continue;
                    }

                    tab.Selected = (tab == value);
                }
            }
        }

        #endregion

        #region public bool CheckConsistence ()

        /// <summary>
        /// Checks the logical consistence state between all tabs
        /// </summary>
        /// <returns></returns>
        public bool CheckConsistence()
        {
            bool ret = true;

            foreach (Tab tab in InnerList)
            {
                // Disabled tabs and SchedulerTabs are skipped. The loop does not stop at the first
                // failure, so every enabled tab's check runs; an empty list returns true.
                if (tab.Enabled)
                {
                    if (!(tab is SchedulerTab))
                    {
                        if (!tab.EditableUnit.CheckConsistence())
                        {
                            ret = false;
                        }
                    }
                }
            }

            return ret;
        }
        #endregion

        #region public bool ForceConsistency ()
        /// <summary>
        /// Checks the logical consistence state between all tabs
        /// </summary>
        /// <returns></returns>
        public bool ForceConsistency()
        {
            foreach (Tab tab in InnerList)
            {
                if (!(tab is SchedulerTab))
                {
                    // Forcing runs on every non-scheduler tab, disabled ones included. The result
                    // then comes from CheckConsistence, which only looks at enabled tabs.
                    tab.EditableUnit.ForceConsistency();
                }
            }

            return CheckConsistence();
        }
        #endregion

        private bool mHasChanged;

        #region internal void OnBeginRefreshCondition(object sender, EventArgs e)
        /// <summary>
        /// Event handler (matching a delgate)
        /// </summary>
        internal void OnBeginRefreshCondition(object sender, EventArgs e)
        {
            // Reset at the start of each refresh, so changes seen outside a refresh are discarded.
            mHasChanged = false;
        }
        #endregion

        #region internal void OnEndRefreshCondition(object sender, EventArgs e)
        /// <summary>
        /// Event handler (matching a delgate)
        /// </summary>
        internal void OnEndRefreshCondition(object sender, EventArgs e)
        {
            // For example, if two tabs flip their Enabled state during one refresh, the flag is
            // set twice but the event fires once here.
            if (mHasChanged && TabsStatusChanged != null)
            {
                TabsStatusChanged(this, EventArgs.Empty);
            }
        }
        #endregion

        private ConditionStore mConditionStore;

        #region internal void Initialize(ConditionStore conditionStore)

        /// <summary>
        /// Set the conditionStore object into _this_ object and synchronise
        /// the events
        /// </summary>
        /// <param name="conditionStore"></param>
        internal void Initialize(ConditionStore conditionStore)
        {
            // Must run before Dispose, which uses this field without a null check.
            mConditionStore = conditionStore;
            mConditionStore.BeginRefresh += new EventHandler(OnBeginRefreshCondition);
            mConditionStore.EndRefresh += new EventHandler(OnEndRefreshCondition);
        }
        #endregion

        #region internal void Dispose ()
        /// <summary>
        /// Cleaning up; removing the data association
        /// </summary>
        internal void Dispose ()
        {
            // Removing with new delegate instances works because delegates compare equal when
            // their target and method match.
            mConditionStore.BeginRefresh -= new EventHandler(OnBeginRefreshCondition);
            mConditionStore.EndRefresh -= new EventHandler(OnEndRefreshCondition);
            mConditionStore = null;
        }
        #endregion

        #region private void OnEnabledChanged(object sender, EventArgs e)
        
        private void OnEnabledChanged(object sender, EventArgs e)
        {
            // Records any change of direction; the sender is not inspected.
            mHasChanged = true;
        }
        #endregion

    }
}
