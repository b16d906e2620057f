/*
 * Shows a pages explorer, an application points explorer and a device points explorer on tabs, and
 * turns their select commands into one selection for the host. SetContent must run first: it
 * stores the application, work mode and selection mode, fills only the explorers whose mode flag
 * is set, then rebuilds the tab strip. Each selection handler records in mUserChoice what kind of
 * item was picked and raises SelectionChanged. Target, Source and CanSelectTarget switch on that
 * choice, and for points they build a data point from the selected item on demand.
 */
using System;
using System.Collections.Generic;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Accounts;
using System.Windows.Forms;
using JALBERIO.Common.Displays.Pages;
using JALBERIO.Common.Types;
using JALBERIO.FX.Displays.UI.Controls.TreeNodes;
using JALBERIO.Common.Items;
using JALBERIO.Common.Displays.Buttons;
using JALBERIO.Common.Displays.Points;

namespace JALBERIO.FX.Displays.UI.Controls
{
    /// <summary>
    /// Helper user control that allows the selection of pages/points for a given DisplayApplication.
    /// </summary>
    public class PointsPagesExplorer : UserControl,IPointPageExplorer
    {

        #region Fields

        /// <summary>
        /// Starts as None, so Target and Source return null and CanSelectSingle returns false until
        /// a select command arrives.
        /// </summary>
        private SelectorChoice mUserChoice = SelectorChoice.None;

        /// <summary>
        /// A page selection sets this and mSelectedSource to the same page, and a single point
        /// selection clears both.
        /// </summary>
        private IApplicationTarget mSelectedTarget;
        private IApplicationSource mSelectedSource;
        /// <summary>
        /// Holds a point only after a single selection of an item without fields, and is cleared
        /// when a page is selected.
        /// </summary>
        private IApplicationItem mSelectedApplicationItem;
        private PointPageSelectionModes mSelectionMode;

        private IDisplayApplication mApplication;

        /// <summary>
        /// Set in the constructor from the first designer tab (the pages tab), so
        /// SetupSelectionMode can add it again after clearing the tab strip.
        /// </summary>
        private TabPage tabPages;
        private TabPage tabPoints;
        /// <summary>
        /// Saved by SetContent; CanSelectTarget allows multiple selection only in FoldersAndPages
        /// mode.
        /// </summary>
        private WorkMode _workMode;

        private TabControl tabMain;
        private TabPage tabPage;
        private TabPage tabAppPoint;
        private FoldersExplorer PagesExplorer;
        private TabPage tabDevPoint;
        private ApplicationPointsExplorer ApplicationPointsExplorer;
        private ApplicationPointsExplorer DevicePointsExplorer;

        private System.ComponentModel.IContainer components = null;
        


        #region Events

        /// <summary>
        /// Raised after any handled select command; the host then reads Target, Source,
        /// ApplicationItem or GetApplicationItems.
        /// </summary>
        public event EventHandler SelectionChanged;

        #endregion

        #endregion

        /// <summary>
        /// Inits the PointPagesExplorer 
        /// </summary>
        public PointsPagesExplorer()
        {
            // Must run before the handlers are attached, because it creates the explorers and
            // tabs.
            InitializeComponent();
            
            //register events
            PagesExplorer.UserCommand += new EventHandler<FolderPageEventArgs>(PagesExplorer_UserCommand);
            // The preview handlers allow only Select, and the command handlers return early on any
            // other command.
            PagesExplorer.PreviewUserCommand+=new EventHandler<FolderPageEventArgs>(PagesExplorer_PreviewUserCommand);
            
            // Both point explorers share the same handlers; HandlePointSingleSelection tells them
            // apart through e.View.
            ApplicationPointsExplorer.PreviewUserCommand += new EventHandler<ApplicationItemEventArgs>(PointsExplorer_PreviewUserCommand);
            ApplicationPointsExplorer.UserCommand += new EventHandler<ApplicationItemEventArgs>(PointsExplorer_UserCommand);

            DevicePointsExplorer.PreviewUserCommand += new EventHandler<ApplicationItemEventArgs>(PointsExplorer_PreviewUserCommand);
            DevicePointsExplorer.UserCommand += new EventHandler<ApplicationItemEventArgs>(PointsExplorer_UserCommand);

            // Read before any SetupSelectionMode call clears tabMain.TabPages, while the designer
            // order Pages, ApplicationPoints, Device Points still holds.
            tabPages = tabMain.TabPages[0];
            tabPoints = tabMain.TabPages[1];
        }

        #region Hanlders

        /// <summary>
        /// Handles the user command.
        /// 
        /// Processes select commands and informs the host.
        /// </summary>
        void PointsExplorer_UserCommand(object sender, ApplicationItemEventArgs e)
        {
            if (e.CommandType != CommandType.Select)
                return;

            // A multiple selection stores nothing here; the explorers keep their own checked
            // points, which CanSelectMultiple and GetApplicationItems read.
            if (e.IsMultiSelect)
                HandlePointMultipleSelection();
            else
                HandlePointSingleSelection(e);
        }

        /// <summary>
        /// Processes a multiple point selection.
        /// </summary>
        private void HandlePointMultipleSelection()
        {
            if (SelectionChanged != null)
                SelectionChanged(this, EventArgs.Empty);
        }

        /// <summary>
        /// Processes the single point selection.
        /// Sets the adequate user choice and the selected application item.
        /// After that, informs the host that the selection has changed.
        /// </summary>
        private void HandlePointSingleSelection(ApplicationItemEventArgs e)
        {
            // Any view other than Application is taken as a device point.
            mUserChoice = (e.View == PointView.Application)
                ? SelectorChoice.ApplicationPoint : SelectorChoice.DevicePoint;

            // Cleared so that a page chosen earlier cannot be returned once a point is chosen.
            mSelectedSource = null;
            mSelectedTarget = null;

            // The item counts only when it is not null and its Fields are null; the cast requires
            // it to implement IStructItem. An item that has fields leaves mSelectedApplicationItem
            // null, so CanSelectSingle returns false.
            var isStatic = e.ApplicationItem != null && ((IStructItem)e.ApplicationItem).Fields == null;

            if (isStatic)
                mSelectedApplicationItem = e.ApplicationItem;
            else
                mSelectedApplicationItem = null;

            // Raised even when no usable item was stored, so the host can refresh its state.
            if (SelectionChanged != null)
                SelectionChanged(this, EventArgs.Empty);
        }

        /// <summary>
        /// Handles the user command preview.
        /// Only the select command can be executed.
        /// </summary>
        void PointsExplorer_PreviewUserCommand(object sender, ApplicationItemEventArgs e)
        {
            // Only Select passes the preview.
            e.CanExecute = (e.CommandType == CommandType.Select);
        }

        /// <summary>
        /// Handles the user command preview.
        /// Only the select command can be executed.
        /// </summary>
        void PagesExplorer_PreviewUserCommand(object sender, FolderPageEventArgs e)
        {
            e.CanExecute = (e.CommandType == CommandType.Select);
        }

        /// <summary>
        /// Handles the user command.
        /// 
        /// Processes select commands and informs the host.
        /// </summary>
        void PagesExplorer_UserCommand(object sender, FolderPageEventArgs e)
        {
            if (e.CommandType != CommandType.Select)
                return;

            // A page is both target and source, so the same page goes into both fields and any
            // point item is dropped.
            mSelectedApplicationItem = null;
            mSelectedTarget = e.Page;
            mSelectedSource = e.Page;
            mUserChoice = SelectorChoice.Page;

            if (SelectionChanged != null)
                SelectionChanged(this, EventArgs.Empty);
        }

        #endregion

        /// <summary>
        /// Combines flags: Page only when the pages explorer holds items, plus whatever each points
        /// explorer reports. For example, pages with items and an application explorer reporting
        /// None gives Page plus the device explorer's flags.
        /// </summary>
        public NodeCategories ListedNodeFlag
        {
            get
            {
                var value = NodeCategories.None;

                if (PagesExplorer.ContainsItems)
                    value|=NodeCategories.Page;
                value|=ApplicationPointsExplorer.ListedNodeFlag;
                value|=DevicePointsExplorer.ListedNodeFlag;
                return value;
            }
        }
        /// <summary>
        /// Prepares the control for a given selection mode and reference application.
        /// </summary>
        /// <param name="displayApplication">Application whose pages and points are to be shown.</param>
        /// <param name="selectionMode">Prepares the explorer to allow the listing and selection of the required items.</param>
        public void SetContent(IDisplayApplication displayApplication, PointPageSelectionModes selectionMode,WorkMode pagesWorkingMode,JALBERIO.Common.Types.IType filterType,bool multiSelect)
        {
            // The point explorers are reset whatever the mode, so an explorer whose flag is not
            // set this time keeps no earlier content.
            mApplication = displayApplication;
            mSelectionMode = selectionMode;
            ApplicationPointsExplorer.Reset();
            DevicePointsExplorer.Reset();

            // Each flag is tested on its own, so a mode combining Page and ApplicationPoint fills
            // both of those explorers.
            if ((selectionMode & PointPageSelectionModes.Page) > 0)
                PagesExplorer.SetContent(displayApplication,pagesWorkingMode);
            if ((selectionMode & PointPageSelectionModes.ApplicationPoint) > 0)
                ApplicationPointsExplorer.SetContent(displayApplication, pagesWorkingMode,PointView.Application,filterType,multiSelect);
            if ((selectionMode & PointPageSelectionModes.DevicePoint) > 0)
                DevicePointsExplorer.SetContent(displayApplication, pagesWorkingMode, PointView.Device, filterType,multiSelect);

            _workMode=pagesWorkingMode;
            // Runs after the explorers are filled, so ContainsItems reflects the new content.
            SetupSelectionMode(PagesExplorer.ContainsItems,ApplicationPointsExplorer.ContainsItems,DevicePointsExplorer.ContainsItems);
        }

        /// <summary>
        /// Gets the selected target.
        /// </summary>
        /// <value>The target.</value>
        public IApplicationTarget Target
        {
            get
            {
                switch (mUserChoice)
                {

                    case SelectorChoice.Page:

                        // Pages implement the target interface.
                        return mSelectedTarget;

                    // Falls through: device and application points both build a data point from
                    // mSelectedApplicationItem.
                    case SelectorChoice.DevicePoint:

                    case SelectorChoice.ApplicationPoint:

                        // Points do not implement either the target or the source interface.
                        return CreateItem<IApplicationTarget>();
                }

                // Reached for None, before any selection.
                return null;
            }
        }

        /// <summary>
        /// Gets the selected source.
        /// </summary>
        /// <value>The source.</value>
        public IApplicationSource Source
        {
            get
            {
                switch (mUserChoice)
                {
                    case SelectorChoice.Page:
                        
                        // Pages implement the source interface.
                        return mSelectedSource;

                    case SelectorChoice.DevicePoint:

                    case SelectorChoice.ApplicationPoint:

                        // Points do not implement either the target or the source interface.
                        return CreateItem<IApplicationSource>();

                }

                return null;
            }
        }

        /// <summary>
        /// Gets the application item.
        /// </summary>
        /// <value>The application item.</value>
        public IApplicationItem ApplicationItem
        {
            get
            {
                return mSelectedApplicationItem;
            }
        }

        /// <summary>
        /// Creates the data point for the item that the user has selected
        /// and returns it cast to the desired type.
        /// </summary>
        /// <typeparam name="T">Interface desired. Only enumerated data points
        /// are supported; any other data point type throws an exception.</typeparam>
        private T CreateItem<T>() where T : class
        {
            // Looks up the points builder in the application's builders pool and asks it for a
            // data point for the selected item. An IEnumDataPoint result is cast to T with as,
            // which gives null if it does not implement T.
            var builder = mApplication.BuildersPool.GetBuilder <IPointsBuilder>();

            var result = builder.CreateDataPoint(mSelectedApplicationItem);

            if (result is IEnumDataPoint)
                return result as T;

            // Any other kind of data point throws here, so Target and Source throw for
            // non-enumerated points.
            throw new InvalidProgramException(
                 "Unsupported dataPoint type on PagePointsExplorer.CreateItemSource");
        }

        public bool CanSelectTarget
        {
            get
            {
                
                // Multiple selection needs FoldersAndPages work mode and every point explorer
                // enabled by the mode to be multiselect. For example, with ApplicationPoint and
                // DevicePoint set and only the application explorer multiselect, the result is
                // false and CanSelectSingle decides.
                var multiMode = _workMode == WorkMode.FoldersAndPages;

                if ((SelectionMode & PointPageSelectionModes.ApplicationPoint) > 0)
                    multiMode = (multiMode && ((IApplicationPointsExplorer)ApplicationPointsExplorer).IsMultiselect);

                if ((SelectionMode & PointPageSelectionModes.DevicePoint) > 0)
                    multiMode = (multiMode && ((IApplicationPointsExplorer)DevicePointsExplorer).IsMultiselect);

                return multiMode ? CanSelectMultiple() : CanSelectSingle();
            }
        }

        private bool CanSelectMultiple()
        {
            IApplicationPointsExplorer appPoints = ApplicationPointsExplorer;
            IApplicationPointsExplorer devicePoints = DevicePointsExplorer;
            

            // True as soon as either explorer has a selected point.
            if (appPoints.HasSelectedPoints)
                return true;
            return devicePoints.HasSelectedPoints;
            
        }

        private bool CanSelectSingle()
        {
            // A page needs a stored target; a point needs the item stored by a single selection.
            switch (mUserChoice)
            {
                case SelectorChoice.Page:
                    return mSelectedTarget != null;

                case SelectorChoice.DevicePoint:

                case SelectorChoice.ApplicationPoint:
                    return mSelectedApplicationItem != null;
            }

            // None never allows a selection.
            return false;
        }
        

        #region Properties

        /// <summary>
        /// Gets the selection mode the explorer has been prepared for.
        /// </summary>
        public PointPageSelectionModes SelectionMode
        {
            get
            {
                return mSelectionMode;
            }
        }

        /// <summary>
        /// Gets the type of user selection from the tabbed interface.
        /// </summary>
        public SelectorChoice UserChoice
        {
            get
            {
                return mUserChoice;
            }
        }

        #endregion

        public List<IApplicationItem> GetApplicationItems()
        {
            IApplicationPointsExplorer appPoints = ApplicationPointsExplorer;
            IApplicationPointsExplorer devicePoints = DevicePointsExplorer;

            // Device items are appended to the list returned by the application explorer, so
            // application items come first.
            var returnValue = appPoints.GetApplicationItems();
            var deviceItems = devicePoints.GetApplicationItems();

            foreach (var item in deviceItems)
            {
                returnValue.Add(item);
            }

            return returnValue;
         }

        private void SetupSelectionMode(bool hasPages, bool hasAppPoints, bool hasDevicePoints)
        {
            // Tabs are added in a fixed order, and each tab appears only when its mode flag is set
            // and its explorer holds items; with no matches the tab strip stays empty.
            tabMain.TabPages.Clear();

            if ((SelectionMode & PointPageSelectionModes.Page) == PointPageSelectionModes.Page)
            {
                if (hasPages)
                    tabMain.TabPages.Add(tabPages);
            }

            if ((SelectionMode & PointPageSelectionModes.ApplicationPoint) == PointPageSelectionModes.ApplicationPoint)
            {
                if (hasAppPoints)
                    tabMain.TabPages.Add(tabAppPoint);
            }

            if ((SelectionMode & PointPageSelectionModes.DevicePoint) == PointPageSelectionModes.DevicePoint)
            {
                if (hasDevicePoints)
                    tabMain.TabPages.Add(tabDevPoint);

            }

        }

        /// <summary>
        /// Clears only the point explorers; the page selection and mUserChoice stay as they were.
        /// </summary>
        internal void ClearSelection()
        {
            IApplicationPointsExplorer appPoints = ApplicationPointsExplorer;
            IApplicationPointsExplorer devicePoints = DevicePointsExplorer;
            appPoints.ClearSelection();
            devicePoints.ClearSelection();

        }

        internal void HighLightElement(string _highLightKey)
        {
            if(!string.IsNullOrEmpty(_highLightKey))
            {
                // The first character picks the explorer: "P" application points, "D" device
                // points, "F" pages; a null, empty or other key does nothing.
                if (_highLightKey.StartsWith("P"))
                {
                    ApplicationPointsExplorer.HighLight(_highLightKey);
                }
                else if (_highLightKey.StartsWith("D"))
                {
                    DevicePointsExplorer.HighLight(_highLightKey);
                }
                else if (_highLightKey.StartsWith("F"))
                {
                    PagesExplorer.HighLight(_highLightKey);
                }
            }
        }

        internal void ExpandAll()
        {
            // Expands all three explorers, whether or not their tabs are shown.
            ApplicationPointsExplorer.ExpandAll();
            DevicePointsExplorer.ExpandAll();
            PagesExplorer.ExpandAll();
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // Disposes the designer component container only when called from Dispose, not from a
            // finalizer.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        /// <summary>
        /// Builds the three tabs in the order Pages, ApplicationPoints, Device Points, each holding
        /// one explorer docked to fill it, with BeginInit and EndInit around each explorer's setup.
        /// </summary>
        private void InitializeComponent()
        {
            this.tabMain = new System.Windows.Forms.TabControl();
            this.tabPage = new System.Windows.Forms.TabPage();
            this.PagesExplorer = new FoldersExplorer();
            this.tabAppPoint = new System.Windows.Forms.TabPage();
            this.ApplicationPointsExplorer = new ApplicationPointsExplorer();
            this.tabDevPoint = new System.Windows.Forms.TabPage();
            this.DevicePointsExplorer = new ApplicationPointsExplorer();
            this.tabMain.SuspendLayout();
            this.tabPage.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.PagesExplorer)).BeginInit();
            this.tabAppPoint.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.ApplicationPointsExplorer)).BeginInit();
            this.tabDevPoint.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.DevicePointsExplorer)).BeginInit();
            this.SuspendLayout();
            // 
            // tabMain
            // 
            this.tabMain.Controls.Add(this.tabPage);
            this.tabMain.Controls.Add(this.tabAppPoint);
            this.tabMain.Controls.Add(this.tabDevPoint);
            this.tabMain.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tabMain.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.tabMain.Location = new System.Drawing.Point(0, 0);
            this.tabMain.Name = "tabMain";
            this.tabMain.SelectedIndex = 0;
            this.tabMain.Size = new System.Drawing.Size(308, 262);
            this.tabMain.TabIndex = 0;
            // 
            // tabPage
            // 
            this.tabPage.Controls.Add(this.PagesExplorer);
            this.tabPage.Location = new System.Drawing.Point(4, 22);
            this.tabPage.Name = "tabPage";
            this.tabPage.Padding = new System.Windows.Forms.Padding(3);
            this.tabPage.Size = new System.Drawing.Size(300, 236);
            this.tabPage.TabIndex = 0;
            this.tabPage.Text = "Pages";
            this.tabPage.UseVisualStyleBackColor = true;
            // 
            // PagesExplorer
            // 
            this.PagesExplorer.Dock = System.Windows.Forms.DockStyle.Fill;
            this.PagesExplorer.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.PagesExplorer.Location = new System.Drawing.Point(3, 3);
            this.PagesExplorer.Name = "PagesExplorer";
            this.PagesExplorer.Size = new System.Drawing.Size(294, 230);
            this.PagesExplorer.TabIndex = 0;
            // 
            // tabAppPoint
            // 
            this.tabAppPoint.Controls.Add(this.ApplicationPointsExplorer);
            this.tabAppPoint.Location = new System.Drawing.Point(4, 22);
            this.tabAppPoint.Name = "tabAppPoint";
            this.tabAppPoint.Padding = new System.Windows.Forms.Padding(3);
            this.tabAppPoint.Size = new System.Drawing.Size(300, 236);
            this.tabAppPoint.TabIndex = 1;
            this.tabAppPoint.Text = "ApplicationPoints";
            this.tabAppPoint.UseVisualStyleBackColor = true;
            // 
            // ApplicationPointsExplorer
            // 
            this.ApplicationPointsExplorer.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ApplicationPointsExplorer.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.ApplicationPointsExplorer.Location = new System.Drawing.Point(3, 3);
            this.ApplicationPointsExplorer.Name = "ApplicationPointsExplorer";
            this.ApplicationPointsExplorer.Size = new System.Drawing.Size(294, 230);
            this.ApplicationPointsExplorer.TabIndex = 0;
            // 
            // tabDevPoint
            // 
            this.tabDevPoint.Controls.Add(this.DevicePointsExplorer);
            this.tabDevPoint.Location = new System.Drawing.Point(4, 22);
            this.tabDevPoint.Name = "tabDevPoint";
            this.tabDevPoint.Padding = new System.Windows.Forms.Padding(3);
            this.tabDevPoint.Size = new System.Drawing.Size(300, 236);
            this.tabDevPoint.TabIndex = 2;
            this.tabDevPoint.Text = "Device Points";
            this.tabDevPoint.UseVisualStyleBackColor = true;
            // 
            // DevicePointsExplorer
            // 
            this.DevicePointsExplorer.Dock = System.Windows.Forms.DockStyle.Fill;
            this.DevicePointsExplorer.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.DevicePointsExplorer.Location = new System.Drawing.Point(3, 3);
            this.DevicePointsExplorer.Name = "DevicePointsExplorer";
            this.DevicePointsExplorer.Size = new System.Drawing.Size(294, 230);
            this.DevicePointsExplorer.TabIndex = 0;
            // 
            // PointsPagesExplorer
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.tabMain);
            this.Name = "PointsPagesExplorer";
            this.Size = new System.Drawing.Size(308, 262);
            this.tabMain.ResumeLayout(false);
            this.tabPage.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.PagesExplorer)).EndInit();
            this.tabAppPoint.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.ApplicationPointsExplorer)).EndInit();
            this.tabDevPoint.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.DevicePointsExplorer)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion
    }

}
