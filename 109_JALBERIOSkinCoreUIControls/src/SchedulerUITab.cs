/*
 * Builds a tab strip from the sub-tabs of a SchedulerTab. Each strip item wraps one sub-tab and
 * hosts a SchedulerHost, whose model comes from a SchedulerTypeAttribute on the type of the
 * sub-tab's editable unit. The control listens for the tab collection's status changes to show
 * only enabled items and to select the first one shown. Disposing detaches that listener.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

using DevComponents.DotNetBar;

namespace JALBERIO.Skin.Core.UI.Controls
{
    public class SchedulerUITab : UserControl
    {
        // The settable tab
        private SchedulerTab mTab;

        // The tab index
        private int mIndex;

        private TabStrip tabStrip;
        private IContainer components;

        public SchedulerUITab()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Chaining to this() creates the tab strip before any items are added. The items keep
        /// sub-tab order. Each host goes into this control's Controls, which is where Reload looks
        /// for it.
        /// </summary>
        public SchedulerUITab(SchedulerTab tab, int index) : this()
        {
            mTab = tab;
            mTab.Tabs.TabsStatusChanged += new EventHandler(Scheduler_TabsStatusChanged);
            mIndex = index;
            SuspendLayout();
            foreach (Tab subTab in tab.Tabs)
            {
                SchedulerUITabItem newTab = new SchedulerUITabItem(subTab);
                tabStrip.Tabs.Add(newTab);
                Controls.Add(newTab.AttachedControl);
            }
            // The handler ignores its arguments, so calling it directly with nulls applies the
            // starting visibility and selection.
            Scheduler_TabsStatusChanged(null, null);
            ResumeLayout(false);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                // Removing the handler means the SchedulerTab's event no longer holds a reference
                // to this control.
                DisposeInternal();
            }
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            tabStrip = new TabStrip();
            SuspendLayout();
            // tabStrip
            tabStrip.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            tabStrip.CanReorderTabs = false;
            tabStrip.CloseButtonVisible = false;
            tabStrip.ColorScheme.TabBackground = SystemColors.Control;
            tabStrip.ColorScheme.TabBackground2 = SystemColors.Control;
            tabStrip.ColorScheme.TabItemBackground = Color.Transparent;
            tabStrip.ColorScheme.TabItemHotBackground = Color.White;
            tabStrip.ColorScheme.TabItemHotBackground2 = Color.FromArgb(250, 215, 141);
            tabStrip.ColorScheme.TabItemHotText = SystemColors.ControlText;
            tabStrip.ColorScheme.TabItemSelectedBackground = Color.RoyalBlue;
            tabStrip.ColorScheme.TabItemSelectedText = Color.White;
            tabStrip.ColorScheme.TabItemText = SystemColors.ControlText;
            tabStrip.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            tabStrip.Location = new Point(0, 0);
            tabStrip.Name = "tabStrip";
            tabStrip.SelectedTab = null;
            tabStrip.SelectedTabFont = new Font("Tahoma", 8.25F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
            tabStrip.ShowFocusRectangle = false;
            tabStrip.ShowMdiChildIcon = false;
            tabStrip.Size = new Size(522, 23);
            tabStrip.TabIndex = 0;
            tabStrip.Text = "tabStrip1";
            // SchedulerUITab
            BackColor = SystemColors.Control;
            Controls.Add(tabStrip);
            Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            Name = "SchedulerUITab";
            Size = new Size(522, 290);
            ResumeLayout(false);
        }

        public void Start()
        {
        }

        // Gets the mapped task
        public SchedulerTab Tab
        {
            get { return mTab; }
        }

        // The tab index
        public int Index
        {
            get { return mIndex; }
        }

        #region Internal helpers
        // Reloads all settings from map
        internal void Reload()
        {
            // Only SchedulerHost controls held directly in Controls are reloaded, which are the
            // hosts added by the constructor.
            foreach (Control ctrl in this.Controls)
            {
                if (ctrl is SchedulerHost)
                    (ctrl as SchedulerHost).Reload();
            }
        }

        // Handles tab subchanges
        void Scheduler_TabsStatusChanged(object sender, EventArgs e)
        {
            // The flag lets only the first enabled item become selected, and this happens on every
            // status change. For enabled states false, true, true, the second item is selected. If
            // nothing is enabled, the selection is left as it was.
            bool bFirstVisibleFound = false;

            // should refresh own tab bottom (visibility)
            foreach (SchedulerUITabItem tabItem in this.tabStrip.Tabs)
            {
                Tab thisTab = tabItem.Tab;
                tabItem.Visible = thisTab.Enabled;
                if (tabItem.Visible && !bFirstVisibleFound)
                {
                    bFirstVisibleFound = true;
                    tabStrip.SelectedTab = tabItem;
                }
            }
        }
        // Disposes internal resources
        private void DisposeInternal()
        {
            if (mTab != null)
            {
                mTab.Tabs.TabsStatusChanged -= new EventHandler(Scheduler_TabsStatusChanged);
                mTab = null;
            }
        }
        #endregion

        // Internal scheduler helpers
        internal class SchedulerUITabItem : TabItem
        {
            // Attached tab
            private Tab mTab;

            // Scheduler Constructor
            internal SchedulerUITabItem(Tab subTab)
            {
                mTab = subTab;
                Text = subTab.Details;
                // Hosts are built here, once per item, when the item is created.
                AttachedControl = CreateAttachedControl(subTab);
            }
            // Returns settable tab
            public Tab Tab
            {
                get { return mTab; }
            }

            #region Private helpers
            // Creates and returns a new SchedulerUI based on SchedulerModel
            private UserControl CreateAttachedControl(Tab tab)
            {
                SchedulerModel model = GetSchedulerModel(tab);
                UserControl ctrl = new SchedulerHost(model, tab);
                ctrl.Dock = DockStyle.Fill;
                return ctrl;
            }

            private SchedulerModel GetSchedulerModel(Tab tab)
            {
                // The attribute is read from the unit's runtime type with inherit set to false, so
                // it must be declared on that exact type. Only the first matching attribute's
                // Model is used.
                Type schedType = tab.EditableUnit.GetType();
                if (schedType.IsDefined(typeof(SchedulerTypeAttribute), false))
                {
                    SchedulerTypeAttribute attrib = (SchedulerTypeAttribute)schedType.
                        GetCustomAttributes(typeof(SchedulerTypeAttribute), false)[0];
                    return attrib.Model;
                }
                else
                    throw new NullReferenceException(
                        string.Format("EditUnit associated to tab {0} is not a scheduler unit, are you targeting the right tab?", tab.Name));
            }
            #endregion
        }
    }
}
