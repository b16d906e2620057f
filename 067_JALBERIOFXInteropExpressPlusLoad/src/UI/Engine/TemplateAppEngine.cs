/*
 * Turns each Tab descriptor of a container into a tab page control, hands each page to the UI
 * manager, and tracks which page is active. InitEngine must run before the other methods: it
 * replaces the container, drops the previous pages and the active page, and rebuilds all pages
 * while the manager's tab list is frozen. SelectTab keeps each Tab's Selected flag in step with
 * the active page, and CheckConsistence asks every page IsValid and passes each result to the
 * manager.
 */
using System.Collections.Generic;
using System.Windows.Forms;
using JALBERIO.FX.Interop.ExpressPlusLoader.ApplicationSelector.UI.Controls;

namespace JALBERIO.FX.Interop.ExpressPlusLoader.ApplicationSelector.UI.Engine
{
    /// <summary>
    /// Builds the tab controls of a container, shows them in the UI manager and keeps the active one.
    /// </summary>
    class TemplateAppEngine
    {
        TemplateAppUIManager m_UI;
        TabContainerBase m_TabContainer;
        /// <summary>
        /// Holds the pages in the order of container.Tabs; each InitEngine call rebuilds it.
        /// </summary>
        List<TabStandard> m_TabControls = new List<TabStandard>();
        /// <summary>
        /// Null after InitEngine until SelectTab receives a TabStandard.
        /// </summary>
        TabStandard m_ActiveTab;

        public TemplateAppEngine(TemplateAppUIManager ui)
        {
            m_UI = ui;
        }

        public TabContainerBase TabContainer
        {
            get { return m_TabContainer; }
        }

        public TabStandard ActiveTab
        {
            get { return m_ActiveTab; }
        }

        public void InitEngine(TabContainerBase container)
        {
            m_TabContainer = container;
            m_TabControls.Clear();
            m_ActiveTab = null;
            m_UI.Clear();
            // FreezeTabList stays true across all AddTab calls and is cleared before the first
            // selection.
            m_UI.FreezeTabList = true;
            foreach (Tab tab in container.Tabs)
            {
                TabStandard tabControl = pCreateTabControl(tab);
                m_TabControls.Add(tabControl);
                m_UI.AddTab(tabControl);
            }
            m_UI.FreezeTabList = false;
            // This calls the manager directly, not this class's SelectTab, so m_ActiveTab and
            // every Selected flag stay unset.
            m_UI.SelectTab(null);
        }

        public void SelectTab(UserControl tab)
        {
            TabStandard tabControl = tab as TabStandard;
            // Null, controls that are not TabStandard, and the page that is already active are
            // ignored, so the manager is not called again for them.
            if (tabControl == null || tabControl == m_ActiveTab) return;
            // Every page's Tab is updated: true only for the chosen page, false for all the
            // others.
            foreach (TabStandard t in m_TabControls) t.Tab.Selected = t == tabControl;
            m_ActiveTab = tabControl;
            m_UI.SelectTab(tabControl);
        }

        /// <summary>
        /// True when every tab is consistent; each tab's mark in the list is updated.
        /// </summary>
        public bool CheckConsistence()
        {
            bool allConsistent = true;
            foreach (TabStandard t in m_TabControls)
            {
                bool consistent = t.IsValid();
                m_UI.SetTabConsistence(t, consistent);
                // Uses &= instead of returning early, so every page is checked and gets its mark
                // even after one fails.
                allConsistent &= consistent;
            }
            return allConsistent;
        }

        TabStandard pCreateTabControl(Tab tab)
        {
            TabStandard tabControl;
            switch (tab.TabModel)
            {
                case eTabModel.NewTemplate:
                    TabNewTemplate newTemplate = new TabNewTemplate();
                    // The new-template page is built from the container's categories.
                    newTemplate.Init(m_TabContainer.Categories);
                    tabControl = newTemplate;
                    break;
                case eTabModel.RegisterTemplate:
                    TabRegisterTemplate register = new TabRegisterTemplate();
                    // Both flags are true: the install and uninstall buttons are enabled and .apx
                    // files are accepted.
                    register.Init(m_TabContainer.TemplatePath, true, true);
                    tabControl = register;
                    break;
                default:
                    // Any other model, including Standard, gets the application-from-template
                    // page.
                    tabControl = new TabApplicationFromTemplate();
                    break;
            }
            // The base Init runs after the page-specific Init and names the control after the tab.
            tabControl.Init(tab, m_TabContainer);
            return tabControl;
        }
    }
}
