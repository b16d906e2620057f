using System;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using DevComponents.DotNetBar;
using JALBERIO.Common.Items.Providers;
using JALBERIO.Common.Units;
using JALBERIO.Common.UoM;
using JALBERIO.Skin.Core.UI.Controls.Summary;

namespace JALBERIO.Skin.Core.UI.Controls
{
    /// <summary>
    /// Hosts a running skin: the list of its enabled tabs on the left, the selected tab's page on
    /// the right. The SkinEngine loads the skin file and calls back to fill and update the list.
    /// </summary>
    public class SkinManager : UserControl
    {
        private SkinEngine mEngine;
        private MeasurementSystem mUnit = MeasurementSystem.Primary;
        private Color mTextColor = Color.Red;
        private Color mAmbientColor = Color.SkyBlue;
        private Icon mInconsistentIcon = null;
        private Icon mSchedulerTabIcon = null;
        private Icon mSummaryTabIcon = null;
        private Font mTabHeaderFont;
        private Panel TabHost;
        private ExplorerBar TabList;
        private IContainer components;

        public SkinManager()
        {
            InitializeComponent();
            // Created after InitializeComponent, so TabList and TabHost exist when the engine
            // calls back.
            mEngine = new SkinEngine(this);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.TabHost = new Panel();
            this.TabList = new ExplorerBar();
            ((ISupportInitialize)(this.TabList)).BeginInit();
            this.SuspendLayout();
            // 
            // TabHost
            // 
            this.TabHost.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            this.TabHost.Location = new Point(205, 0);
            this.TabHost.Name = "TabHost";
            this.TabHost.Size = new Size(299, 216);
            this.TabHost.TabIndex = 1;
            // 
            // TabList
            // 
            this.TabList.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left;
            this.TabList.BackColor = SystemColors.Control;
            this.TabList.GroupSpacing = 3;
            this.TabList.Location = new Point(0, 0);
            this.TabList.Name = "TabList";
            this.TabList.Size = new Size(204, 216);
            this.TabList.TabIndex = 0;
            // 
            // SkinManager
            // 
            this.Controls.Add(this.TabList);
            this.Controls.Add(this.TabHost);
            this.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.Name = "SkinManager";
            this.Size = new Size(504, 216);
            ((ISupportInitialize)(this.TabList)).EndInit();
            this.ResumeLayout(false);
        }

        #region Appearance

        [Description("Tabs text forecolor and tab header forecolor")]
        [Category("Appearance")]
        public Color TextColor
        {
            get { return mTextColor; }
            set
            {
                mTextColor = value;
                UpdateTabsStyle();
            }
        }

        [Description("Ambient color")]
        [Category("Appearance")]
        public Color AmbientColor
        {
            get { return mAmbientColor; }
            set
            {
                mAmbientColor = value;
                TabList.BackColor = value;
                UpdateTabsStyle();
            }
        }

        [Category("Appearance")]
        [Description("Header font")]
        public Font TabHeaderFont
        {
            get { return mTabHeaderFont; }
            set
            {
                mTabHeaderFont = value;
                UpdateTabsStyle();
            }
        }

        [Description("Icon displayed when tab is not consistent")]
        [Category("Appearance")]
        public Icon NotConsistentIcon
        {
            get { return mInconsistentIcon; }
            set { mInconsistentIcon = value; }
        }

        [Description("Icon displayed on scheduler tabs")]
        [Category("Appearance")]
        public Icon SchedulerTabIcon
        {
            get { return mSchedulerTabIcon; }
            set { mSchedulerTabIcon = value; }
        }

        [Description("Icon displayed on summary tabs")]
        [Category("Appearance")]
        public Icon SummaryTabIcon
        {
            get { return mSummaryTabIcon; }
            set { mSummaryTabIcon = value; }
        }

        #endregion

        #region Skin

        /// <summary>
        /// Full path of the skin file (.skc) that StartTest loads.
        /// </summary>
        [Category("Skin")]
        [DefaultValue(null)]
        public string SkinFile
        {
            get { return mEngine.File; }
            set { mEngine.File = value; }
        }

        /// <summary>
        /// Data source handed to the skin when it starts.
        /// </summary>
        [Category("Skin")]
        public IDataProvider Provider
        {
            get { return mEngine.Provider; }
            set { mEngine.Provider = value; }
        }

        /// <summary>
        /// Time in milliseconds between refreshes of the polled variables; 0 stops polling.
        /// </summary>
        [Category("Skin")]
        public int PollingInterval
        {
            get { return mEngine.PollingInterval; }
            set { mEngine.PollingInterval = value; }
        }

        /// <summary>
        /// Measurement system the variables are shown in; Primary and Secondary match the skin's
        /// Primary and Secondary units.
        /// </summary>
        [Category("Skin")]
        public MeasurementSystem Unit
        {
            get { return mUnit; }
            set
            {
                mUnit = value;
                mEngine.UnitMode = (eMeasureSystem)value;
            }
        }

        /// <summary>
        /// The running skin, or null before StartTest and after Stop.
        /// </summary>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public SkinBase Skin
        {
            get { return mEngine.Skin; }
        }

        /// <summary>
        /// Loads SkinFile and shows its tabs, with the NoCache rule off (test mode).
        /// </summary>
        public void StartTest()
        {
            mEngine.Start(SkinEngine.RunMode.Test);
        }

        /// <summary>
        /// Loads SkinFile and shows its tabs, with the NoCache rule on: the NoCache variables are read
        /// again through the provider on their interval and shown every PollingInterval.
        /// </summary>
        public void Start()
        {
            mEngine.Start(SkinEngine.RunMode.Normal);
        }

        /// <summary>
        /// Unloads the skin and its tabs.
        /// </summary>
        public void Stop()
        {
            mEngine.Stop();
        }

        /// <summary>
        /// Reads every variable again.
        /// </summary>
        public void Reload()
        {
            mEngine.Reload();
        }

        /// <summary>
        /// True when every enabled tab holds valid values.
        /// </summary>
        public bool CheckConsistence()
        {
            return mEngine.CheckConsistence();
        }

        /// <summary>
        /// Writes every invalid value back within its limits; returns the consistence afterwards.
        /// </summary>
        public bool ForceConsistency()
        {
            return mEngine.ForceConsistency();
        }

        /// <summary>
        /// The enabled summary tabs with their current values.
        /// </summary>
        public SummaryTabs GetSummaryTabs()
        {
            return mEngine.GetSummaryTabsInternal();
        }

        /// <summary>
        /// Writes the summary tabs to a text file: per tab its title and description, then one
        /// tab-separated line per item (name, value, description), tabs separated by an empty line.
        /// </summary>
        public void ExportSummaryTabs(string fileName)
        {
            SummaryTabs tabs = GetSummaryTabs();
            using (StreamWriter writer = new StreamWriter(fileName, false))
            {
                foreach (JALBERIO.Skin.Core.UI.Controls.Summary.SummaryTab tab in tabs)
                {
                    writer.WriteLine(tab.Title);
                    writer.WriteLine(tab.Description);
                    foreach (SummaryItem item in tab)
                    {
                        writer.WriteLine("{0}\t{1}\t{2}", item.Name, item.Value, item.Description);
                    }
                    writer.WriteLine();
                }
            }
        }

        #endregion

        #region SkinEngine callbacks

        /// <summary>
        /// Shows the wait cursor while the engine loads the skin.
        /// </summary>
        internal bool Wait
        {
            get { return Cursor == Cursors.WaitCursor; }
            set { Cursor = value ? Cursors.WaitCursor : Cursors.Default; }
        }

        /// <summary>
        /// Removes the tab list and the shown page.
        /// </summary>
        internal void Clear()
        {
            SuspendLayout();
            TabList.Groups.Clear();
            TabList.RecalcLayout();
            TabHost.Controls.Clear();
            ResumeLayout();
        }

        /// <summary>
        /// Removes all entries from the tab list; the shown page stays.
        /// </summary>
        internal void ClearTabList()
        {
            TabList.Groups.Clear();
        }

        /// <summary>
        /// true suspends the tab list layout, false resumes it and lays the list out once.
        /// </summary>
        internal bool FreezeTabList
        {
            set
            {
                if (value)
                {
                    TabList.SuspendLayout();
                }
                else
                {
                    TabList.ResumeLayout();
                    UpdateTabsStyle();
                    TabList.RecalcLayout();
                }
            }
        }

        /// <summary>
        /// Adds an entry for a SkinTab, SummaryTab, SchedulerUITab or external SkinTabBase.
        /// </summary>
        internal void AddTab(object tab)
        {
            SkinTabItem item = null;

            if (tab is SkinTab)
            {
                SkinTab skinTab = (SkinTab)tab;
                item = new SkinTabItem(skinTab, skinTab, skinTab.Tab, null, mInconsistentIcon);
                item.IsConsistent = skinTab.Tab.EditableUnit.IsConsistent;
            }
            else if (tab is SummaryTab)
            {
                SummaryTab summaryTab = (SummaryTab)tab;
                item = new SkinTabItem(summaryTab, summaryTab, summaryTab.Tab, mSummaryTabIcon, null);
            }
            else if (tab is SchedulerUITab)
            {
                SchedulerUITab schedulerTab = (SchedulerUITab)tab;
                item = new SkinTabItem(schedulerTab, schedulerTab, schedulerTab.Tab, mSchedulerTabIcon, null);
            }
            else if (tab is SkinTabBase)
            {
                SkinTabBase external = (SkinTabBase)tab;
                item = new SkinTabItem(external, external.GetContext(), external.Tab, external.Icon, null);
            }

            if (item == null)
            {
                throw new ApplicationException("SkinManager.AddTab has received an unknow tab type.");
            }
            UpdateTabStyle(item.Source);
            item.Click += new EventHandler(TabClicked);
            TabList.Groups.Add(item);
        }

        /// <summary>
        /// Shows the page and highlights its entry; null selects the first entry through the engine.
        /// </summary>
        internal void SelectTab(UserControl tab)
        {
            if (tab == null)
            {
                if (TabList.Groups.Count > 0)
                {
                    SetActiveTab(null);
                }
            }
            else
            {
                SuspendLayout();
                // One page at a time; the previous one is removed, not disposed.
                TabHost.Controls.Clear();
                tab.Dock = DockStyle.Fill;
                TabHost.Controls.Add(tab);
                SetActiveTab(tab);
                ResumeLayout();
            }
        }

        /// <summary>
        /// Shows the page again if it is still listed, otherwise the first entry.
        /// </summary>
        internal void TrySelectTab(UserControl tab)
        {
            foreach (SkinTabItem item in TabList.Groups)
            {
                if (item.Tab == tab)
                {
                    SelectTab(tab);
                    return;
                }
            }
            SelectTab(null);
        }

        /// <summary>
        /// Marks the entry of a SkinTab with the not-consistent icon, or clears the mark.
        /// </summary>
        internal void SetTabConsistence(SkinTab tab, bool status)
        {
            foreach (SkinTabItem item in TabList.Groups)
            {
                if (item.Tab == tab)
                {
                    item.IsConsistent = status;
                }
            }
            TabList.RecalcLayout();
        }

        internal void OnConditionsError(object sender, ExceptionArgs e)
        {
            MessageBox.Show(e.Exception.Message, "Skin conditions", MessageBoxButtons.OK, MessageBoxIcon.Warning);
        }

        /// <summary>
        /// Cancel stops the tab's reads and writes until its ignore state is reset.
        /// </summary>
        internal void OnReadFailed(object sender, ExceptionArgs e)
        {
            e.Cancel = MessageBox.Show(e.Exception.Message, "Read failed", MessageBoxButtons.OKCancel, MessageBoxIcon.Warning) == DialogResult.Cancel;
        }

        internal void OnWriteFailed(object sender, ExceptionArgs e)
        {
            // No Cancel: ignore mode is for an offline device, and a refused value is not one.
            MessageBox.Show(e.Exception.Message, "Write failed", MessageBoxButtons.OK, MessageBoxIcon.Warning);
        }

        #endregion

        #region Private helpers

        private void TabClicked(object sender, EventArgs e)
        {
            SkinTabItem item = sender as SkinTabItem;
            if (item != null)
            {
                mEngine.SelectTab(item.Tab);
            }
        }

        private void SetActiveTab(UserControl tab)
        {
            if (tab == null)
            {
                SkinTabItem first = (SkinTabItem)TabList.Groups[0];
                first.Selected = true;
                mEngine.SelectTab(first.Tab);
                return;
            }
            foreach (SkinTabItem item in TabList.Groups)
            {
                item.Selected = (item.Tab == tab);
            }
        }

        private void UpdateTabsStyle()
        {
            foreach (SkinTabItem item in TabList.Groups)
            {
                UpdateTabStyle(item.Source);
            }
        }

        /// <summary>
        /// Header colours and font of a page: ambient colour as the header gradient, text colour
        /// as its text.
        /// </summary>
        private void UpdateTabStyle(object tab)
        {
            SkinTabHeader header = null;
            if (tab is SkinTab)
            {
                header = ((SkinTab)tab).Header;
            }
            else if (tab is SummaryTab)
            {
                header = ((SummaryTab)tab).Header;
            }
            else if (tab is SkinTabBase)
            {
                SkinTabBase external = (SkinTabBase)tab;
                external.AmbientColor = mAmbientColor;
                external.TextColor = mTextColor;
                external.HeaderFont = mTabHeaderFont;
            }

            if (header != null)
            {
                header.GradientLabel.StartColor = mAmbientColor;
                header.GradientLabel.ForeColor = mTextColor;
                if (mTabHeaderFont != null)
                {
                    header.GradientLabel.Font = mTabHeaderFont;
                }
            }
        }

        #endregion

        /// <summary>
        /// Entry of the tab list: the tab name, its details below, and its icon.
        /// </summary>
        internal class SkinTabItem : ExplorerBarGroupItem
        {
            private object mSource;
            private UserControl mTab;
            private bool mSelected;
            private Image mIcon;
            private Image mInconsistentIcon;

            internal SkinTabItem(object source, UserControl page, Tab tab, Icon icon, Icon inconsistentIcon)
            {
                mSource = source;
                mTab = page;
                if (icon != null) mIcon = icon.ToBitmap();
                if (inconsistentIcon != null) mInconsistentIcon = inconsistentIcon.ToBitmap();
                Text = tab.Name;
                Image = mIcon;
                ExpandButtonVisible = false;
                HeaderExpands = false;
                if (tab.Details != null)
                {
                    ButtonItem details = new ButtonItem("content", tab.Details);
                    details.Enabled = false;
                    SubItems.Add(details);
                }
            }

            /// <summary>
            /// What the engine passed to AddTab.
            /// </summary>
            internal object Source
            {
                get { return mSource; }
            }

            /// <summary>
            /// The page shown when the entry is selected.
            /// </summary>
            internal UserControl Tab
            {
                get { return mTab; }
            }

            internal bool Selected
            {
                get { return mSelected; }
                set
                {
                    StockStyle = value ? eExplorerBarStockStyle.BlueSpecial : eExplorerBarStockStyle.Blue;
                    Expanded = value;
                    mSelected = value;
                }
            }

            /// <summary>
            /// Without a not-consistent icon the entry keeps its own image.
            /// </summary>
            internal bool IsConsistent
            {
                get { return mInconsistentIcon == null || Image != mInconsistentIcon; }
                set
                {
                    if (mInconsistentIcon != null)
                    {
                        Image = value ? mIcon : mInconsistentIcon;
                    }
                }
            }
        }
    }
}
