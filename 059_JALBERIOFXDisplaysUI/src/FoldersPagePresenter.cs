/*
 * Keeps a folder explorer tree, a folder editor, a page editor and a page designer in step over
 * one display application, turning their events into changes to the application's folders, pages
 * and points. Commands come in pairs: a preview handler only sets CanExecute from item types and
 * capacity limits, and the matching command handler changes the model and reports the affected
 * item through the SetTarget calls on the event arguments. mSelectedItem holds the folder, page or
 * application last selected, and the editor-change handlers write edited values back into it.
 * mCopyItem is the single clipboard entry for explorer copy and cut, while mCopiedItems holds
 * points copied or cut inside the designer. The constructor loads every view and only then
 * subscribes the handlers; Reload repeats the loading later.
 */
using System;
using JALBERIO.Utilities.Cloning;
using System.Collections.Generic;
using System.Text;
using System.Drawing;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Folders;
using JALBERIO.Common.Displays.Pages;
using JALBERIO.Common.Displays.Points;
using JALBERIO.FX.Displays.UI.Controls;
using System.Windows.Forms;
using DevComponents.DotNetBar;
using System.ComponentModel;
using JALBERIO.Common.Utilities;
using JALBERIO.Common.Collections;

namespace JALBERIO.FX.Displays.UI
{
    /// <summary>
    /// Presenter specialized for IFolderExplorer and IDisplayApplication and IFolderEditor.
    /// </summary>
    internal class FoldersPagePresenter : PresenterBase
    {

        #region Events
        /// <summary>
        /// Issued when a page is selected from the explorer.
        /// </summary>
        public event EventHandler PageSelected;

        //Issued when a folder is selected from the explorer.
        public event EventHandler FolderSelected;

        //Issued when a page is renamed thru the editor.
        public event EventHandler PageRenamed;

        #endregion
        #region Fields
        /// <summary>
        /// Containing the treeview component that is a Folder Explorer.
        /// </summary>
        IFolderExplorer mExplorer = null;
        /// <summary>
        /// Display application whose folders and pages are presented.
        /// </summary>
        IDisplayApplication mApplication = null;
        /// <summary>
        /// Editor of characteristics of folder.
        /// </summary>
        IFolderEditor mFolderEditor = null;
        /// <summary>
        /// Editor of characteristics of page.
        /// </summary>
        IPageEditor mPageEditor = null;
        /// <summary>
        /// Factory of new folders and pages. It is present to simplify creation according to
        /// actual context.
        /// </summary>
        IFolderBuilder mFactory = null;
        /// <summary>
        /// Page designer for associated points.
        /// </summary>
        IPageDesigner mPageDesigner = null;
        /// <summary>
        /// Manager for points, provides means to manage creation, modifications of existing
        /// points.
        /// </summary>
        PointManager mPointManager = null;
        /// <summary>
        /// Current folder or page of presentation.
        /// </summary>
        object mSelectedItem = null;
        /// <summary>
        /// Manager for copied items.
        /// </summary>
        CopiedItems mCopiedItems = new CopiedItems();
        /// <summary>
        /// Specifies if the FolderSelected event must be suppressed while the explorer is updated.
        /// </summary>
        bool mSuppressFolderContextSelection=false;
        /// <summary>
        /// Item copied or cut from the explorer.
        /// </summary>
        CopiedItem mCopyItem = null;
        #endregion
        /// <summary>
        /// Constructs a new presenter using specified explorer.
        /// </summary>
        /// <param name="explorer">Window containing explorer, must not be null.</param>
        /// <param name="folderEditor">Editor of folders.</param>
        /// <param name="pageEditor">Editor of pages.</param>
        /// <exception cref="ArgumentNullException">If explorer or editor is null.</exception>
        public FoldersPagePresenter(IDisplayApplication displayApplication, IFolderExplorer explorer, IFolderEditor folderEditor, IPageEditor pageEditor, IPageDesigner pageDesigner)
        {
            // Only the explorer, the folder editor and the application are checked here; the page
            // editor is dereferenced a few lines below without a check.
            if (explorer == null) throw new ArgumentNullException("folderExplorer", "Parameter cannot be null.");
            if (folderEditor == null) throw new ArgumentNullException("editor", "Parameter cannot be null.");
            if (displayApplication == null) throw new ArgumentNullException("displayApplication", "Parameter cannot be null.");
            mApplication = displayApplication;
            mFolderEditor = folderEditor;
            mPageEditor = pageEditor;
            // The folder builder is fetched by type from the application's builder pool; Add uses
            // it to create every new folder and page.
            mFactory = displayApplication.BuildersPool.GetBuilder<IFolderBuilder>();
            // The explorer and both editors are filled before any handler below is subscribed, so
            // events they raise while loading do not reach this presenter.
            explorer.SetContent(displayApplication);
            // The page editor offers only the timeouts, entry states and characters that the
            // display description supports.
            mPageEditor.SetContents(mApplication.Display.PagesInfo.SupportedTimeouts, mApplication.Display.PagesInfo.SupportedEntryStates, mApplication.Display.CharactersInfo);
            // The folder editor receives the application's enable conditions, password levels,
            // supported buttons, character set and maximum menu name length; Reload passes the
            // same values again.
            mFolderEditor.SetContents(mApplication.EnableConditions, displayApplication.AvailablePasswordLevels, displayApplication.Display.ButtonsInfo.SupportedButtons, mApplication.Display.CharactersInfo,mApplication.Display.FoldersInfo.MaxMenuNameLength);

            mExplorer = explorer;
            #region Hook Up Explorer Events
            // Move requests arrive as a preview and a command; the preview handler decides which
            // source and destination pairs are accepted, and the command handler relies on that by
            // casting the destination to the source's kind.
            mExplorer.MoveCommand += new EventHandler<MoveCommandEventArgs>(mExplorer_MoveCommand);
            mExplorer.PreviewMoveCommand += new EventHandler<MoveCommandEventArgs>(mExplorer_PreviewMoveCommand);
            // Explorer commands of every type go through the two dispatch handlers below, which
            // switch on CommandType.
            mExplorer.UserCommand += new EventHandler<FolderPageEventArgs>(mExplorer_UserCommand);
            mExplorer.PreviewUserCommand += new EventHandler<FolderPageEventArgs>(mExplorer_PreviewUserCommand);
            mExplorer.ItemRenamed += new EventHandler<FolderPageEventArgs>(mExplorer_ItemRenamed);
            #endregion

            #region Hook Up Editor Events
            // These editor events all write the edited values into the item held in mSelectedItem,
            // so that field must point at the folder or page the editor is showing.
            mFolderEditor.StatusChanged += new EventHandler(mEditor_FolderStatusChanged);
            mFolderEditor.ButtonSelected += new EventHandler<ButtonSelectionEventArgs>(mEditor_ButtonSelected);
            mFolderEditor.ButtonUnSelected += new EventHandler<ButtonSelectionEventArgs>(mEditor_ButtonUnSelected);
            mFolderEditor.EnabledConditionChanged += new EventHandler(mEditor_EnabledConditionChanged);
            mFolderEditor.AccountLevelChanged += new EventHandler(mEditor_AccountLevelChanged);            
            mPageEditor.PageStatusChanged += new EventHandler(mPageEditor_PageStatusChanged);
            #endregion

            // One point manager is shared by the designer and by this presenter, which uses it to
            // edit and replace points.
            mPointManager = new PointManager(displayApplication);
            // The designer wired up here is the one owned by the page editor, and Select(IPage)
            // later reaches it through the same Designer property.
            mPageDesigner = mPageEditor.Designer;
            mPageDesigner.SetContent(mApplication, mPointManager);
            mPageDesigner.PreviewUserCommand += new EventHandler<PageDesignerEventArgs>(mPageDesigner_PreviewUserCommand);
            mPageDesigner.UserCommand += new EventHandler<PageDesignerEventArgs>(mPageDesigner_UserCommand);

                           }
        #region Page Designer Event Handling
        /// <summary>
        /// Sets CanExecute for designer commands, each type by its own rule. Add is allowed only
        /// when the selected item is a page that can place a point at the current mouse position;
        /// when no page is selected, CanExecute is left as it came. Cut needs at least one selected
        /// point, Select is always allowed, and Paste and ReplacePoint have their own checks below.
        /// </summary>
        private void mPageDesigner_PreviewUserCommand(object sender, PageDesignerEventArgs e)
        {
            if (e.CommandType == CommandType.Add)
            {
                IPage page = mSelectedItem as IPage;
                // The sender is cast to the designer so its current mouse position can be read;
                // the position is then turned into a Location for the page check.
                IPageDesigner pageDesigner = sender as IPageDesigner;
                Point point = pageDesigner.CurrentMousePosition;
                if (page != null) e.CanExecute = page.CanPlacePointAt(new Location(point.X, point.Y));
            }
            if (e.CommandType == CommandType.Select) e.CanExecute = true;
            if (e.CommandType == CommandType.Copy)
            {
                // Copy is refused as soon as one selected point is not cloneable, and the return
                // keeps a later cloneable point from setting it back to true. With no selected
                // points the loop does not run and CanExecute keeps its incoming value.
                foreach (IPoint iPoint in e.SelectedPoints)
                {
                    IPoint point = iPoint;
                    if (!point.IsCloneable)
                    {
                        e.CanExecute = false;
                        return;
                    }
                    else
                        e.CanExecute = true;
                }
            }
            if (e.CommandType == CommandType.Cut) e.CanExecute = e.SelectedPoints.Count > 0;


                      
            if (e.CommandType == CommandType.Paste)
            {
                // The paste offset is the distance from the selection origin to the mouse.
                // Example: origin (10,20) and mouse (50,70) give a delta of (40,50), so a
                // selection rectangle at (10,20) with size 30x10 is tested at (50,70) with the
                // same size.
                int deltaX = e.MouseLocation.X - e.SelectionOrigin.X;
                int deltaY = e.MouseLocation.Y - e.SelectionOrigin.Y;
                Rectangle rectangle = e.SelectionRectangle;
                rectangle.Offset(deltaX, deltaY);
                // The shifted rectangle must lie wholly inside the pasteable area; partial overlap
                // is refused.
                bool contains = e.PasteableArea.Contains(rectangle);
                // An empty point clipboard refuses paste whatever the position.
                e.CanExecute = mCopiedItems.Count <= 0 ? false : contains;
            }
            if (e.CommandType == CommandType.ReplacePoint)
            {
                // Replacement works on exactly one point, and only on one that reports it can be
                // replaced; any other selection count refuses it.
                if (e.SelectedPoints.Count == 1)
                {
                    IPoint point = e.SelectedPoints[0];
                    e.CanExecute = (point != null && point.CanBeReplaced);
                }
                else
                    e.CanExecute = false;
            }


        }

        /// <summary>
        /// Carries out designer commands against the model, then refreshes the explorer and the
        /// designer as each case needs. Copy and Cut only fill the point clipboard; Paste moves or
        /// clones the points in it.
        /// </summary>
        private void mPageDesigner_UserCommand(object sender, PageDesignerEventArgs e)
        {
            switch (e.CommandType)
            {
                case CommandType.Add:
                    if (e.AssociatedPoint != null)
                    {
                        // The point is added to the page held in mSelectedItem, the explorer node
                        // for that page is refreshed, and then the designer draws the point.
                        IPage page = mSelectedItem as IPage;
                        page.Points.Add(e.AssociatedPoint);
                        mExplorer.UpdateSelectedItem(page);
                        mPageDesigner.AddPoint(e.AssociatedPoint);
                    }
                    break;
                case CommandType.Remove:
                    if (e.AssociatedPoint != null)
                    {
                        // Removal uses the hosting page carried by the event rather than
                        // mSelectedItem; only the model and the explorer node are updated here.
                        e.HostingPage.Points.Remove(e.AssociatedPoint);
                        mExplorer.UpdateSelectedItem(e.HostingPage);                        
                    }
                    break;
                case CommandType.Cut:
                case CommandType.Copy:
                    // Copy and Cut both store references to the selected points, replacing earlier
                    // clipboard content; CutMode and the source page decide at paste time whether
                    // the points are moved or cloned.
                    mCopiedItems.Clear();
                    foreach (IPoint point in e.SelectedPoints)
                    {
                        mCopiedItems.Add(point);
                    }
                    mCopiedItems.CutMode = (e.CommandType == CommandType.Cut);
                    mCopiedItems.HostingPage = e.HostingPage;
                    break;
                case CommandType.Paste:
                    PasteDesignerPoints(e);
                    break;
                case CommandType.Select:
                    // Selecting a page without a point only reloads the designer on that page;
                    // when a point is also given, the selection is passed to the explorer so the
                    // tree shows that point.
                    if (e.HostingPage != null && e.AssociatedPoint == null)
                    {
                        mPageDesigner.Page = e.HostingPage;
                        mPageDesigner.UpdateContents();
                    }
                    if (e.HostingPage != null && e.AssociatedPoint != null)
                    {
                        mExplorer.Select(e.HostingPage, e.AssociatedPoint);
                    }
                    break;
                case CommandType.EditPoint:
                    if (e.AssociatedPoint != null)
                    {
                        ShowEditPointDialog(e.HostingPage, e.AssociatedPoint);
                    }
                    break;

                case CommandType.ReplacePoint:
                    // Replacement goes through the same routine as the explorer's ReplacePoint
                    // command, which throws when the point or the page is null.
                    ReplacePoint(e.HostingPage, e.AssociatedPoint);
                    break;
            }                 
        }
        #endregion

        #region Explorer Event Handling
        /// <summary>
        /// Explorer user command verification.
        /// </summary>
        /// <param name="sender">Sender of event.</param>
        /// <param name="e">Argument of event.</param>
        void mExplorer_PreviewUserCommand(object sender, FolderPageEventArgs e)
        {
            // Sets CanExecute for explorer commands by type. Command types with no case here, and
            // types whose helper does not reach a setting, keep the value the event arrived with.
            switch (e.CommandType)
            {
                case CommandType.Add:
                    PreviewAdd(e);
                    break;
                case CommandType.Remove:
                    PreviewRemove(e);
                    break;
                case CommandType.Copy:
                    PreviewCopyCut(e);
                    break;
                case CommandType.Cut:
                    PreviewCopyCut(e);
                    break;
                case CommandType.Paste:
                    PreviewPaste(e);
                    break;
                case CommandType.Select:
                    e.CanExecute = true;
                    break;
                case CommandType.EditPoint:
                    // Editing applies only to point nodes.
                    e.CanExecute = (e.Point != null);
                    break;
                case CommandType.ReplacePoint:
                    // A point node can be replaced only when the point reports CanBeReplaced;
                    // other nodes are refused.
                    e.CanExecute = e.Point != null && e.Point.CanBeReplaced;
                    break;
                case CommandType.MenuPageAdd:
                    // MenuPageAdd is allowed on a normal page or a normal folder node. The command
                    // dispatcher below has no case for it, so nothing here carries it out.
                    e.CanExecute = ((e.Page != null && e.Page.Type.Id == PageTypeEnum.Normal) || (e.Folder != null && e.Folder.Type.Id == FolderTypeEnum.Normal));
                    break;

            }
        }
        /// <summary>
        /// Processes explorer user command according to command name and parameters.
        /// </summary>
        /// <param name="sender">Sender of event.</param>
        /// <param name="e">Arguments of command.</param>
        void mExplorer_UserCommand(object sender, FolderPageEventArgs e)
        {
            // Runs each allowed explorer command through its helper; each helper sets CanExecute
            // to true on success and calls SetTarget so the explorer can show the affected item.
            switch (e.CommandType)
            {
                case CommandType.Add:
                    Add(e);
                    break;
                case CommandType.Remove:
                    Remove(e);
                    break;
                case CommandType.Copy:
                    Copy(e);
                    break;
                case CommandType.Cut:
                    Cut(e);
                    break;
                case CommandType.Paste:
                    Paste(e);
                    break;
                case CommandType.Select:
                    Select(e);
                    break;
                case CommandType.EditPoint:
                    Edit(e);
                    break;
                case CommandType.ReplacePoint:
                    ReplacePoint(e.HostingPage, e.Point);
                    break;

            }
        }
        /// <summary>
        /// Chacnges found name according to editor value.
        /// </summary>
        /// <param name="sender">Sender of event.</param>
        /// <param name="e">Arguments of command.</param>
        void mExplorer_ItemRenamed(object sender, FolderPageEventArgs e)
        {
            // Both branches run when the event carries a folder and a page. The new name is stored
            // in the model first, and the editor then shows the model's Name, so it displays
            // whatever the setter kept. Only a page rename raises PageRenamed.
            if (e.Folder != null)
            {
                e.Folder.Name = e.NewItemName;
                mFolderEditor.FolderName = e.Folder.Name;
            }
            if (e.Page != null)
            {
                e.Page.Name = e.NewItemName;
                mPageEditor.PageName = e.Page.Name;
                OnPageRenamed();
            }
        }
        /// <summary>
        /// Function which controls the paste operation requests.
        /// </summary>
        /// <param name="e"></param>
        private void PreviewPaste(FolderPageEventArgs e)
        {
            // The default is false, and only a clipboard item whose kind matches the target node
            // can turn it true.
            e.CanExecute = false;
            if (mCopyItem == null)
                e.CanExecute = false;
            else
            {
                // A folder can be pasted only on the application node, and only while the folder
                // limit is not reached. EventMessage names the clipboard kind even when the target
                // node is wrong and CanExecute stays false.
                if (mCopyItem.Source is IFolder)
                {
                    if (e.Application != null)
                        e.CanExecute = CanAddFolder();
                    e.EventMessage = "Folder";
                }
                else if (mCopyItem.Source is IPage)
                {
                    // A page can be pasted only on a folder node that is not a menu folder and
                    // still has room under its type's page limit.
                    if (e.Folder != null)
                        e.CanExecute = (e.Folder.Type.Id == FolderTypeEnum.Menu) ? false : CanAddPage(e.Folder);
                    e.EventMessage = "Page";
                }
                else if (mCopyItem.Source is IPoint)
                {
                    // A point can be pasted on any page node, with no capacity check.
                    if (e.Page != null)
                        e.CanExecute = true;
                    e.EventMessage = "Point";
                }
            }
        }
        /// <summary>
        /// Function which controls copy,cut operation requests.
        /// </summary>
        /// <param name="e"></param>
        private void PreviewCopyCut(FolderPageEventArgs e)
        {
            // Starts from true, and each later check overrides it, so the last check that applies
            // decides. The application node is refused. A folder can only be copied, and only when
            // its type is Normal, never cut. A page can be copied or cut when it is not a menu
            // page and some folder hosts it. Point nodes are always refused here.
            e.CanExecute = true;

            if (e.Application != null)
                e.CanExecute = false;
            if (e.Folder != null)
            {
                //Only base folder should be copied
                if ((e.Folder.Type.Id == FolderTypeEnum.Normal) && (e.CommandType == CommandType.Copy))
                    e.CanExecute = true;
                else
                    e.CanExecute = false;

                if (e.CommandType == CommandType.Cut)
                    e.CanExecute = false;   //Base Folder should not be cut
            }
            if (e.Page != null)
            {
                //menu page should not be copied
                if (e.Page.Type.Id == PageTypeEnum.MENU_PAGE)
                    e.CanExecute = false;                
                else
                {
                    // A page can be copied or cut only when an application folder hosts it,
                    // because Cut and Paste need that folder.
                    IFolder folder = FindFolder(e.Page);
                    e.CanExecute = (folder != null);
                }
            }
            if (e.Point != null)
                e.CanExecute = false;
        }
        /// <summary>
        /// Function which controls the Add operation requests.
        /// </summary>
        /// <param name="e"></param>
        private void PreviewAdd(FolderPageEventArgs e)
        {
            // The application node asks whether another folder fits. A folder node needs a type
            // that allows adding pages and room under its page limit. A page node alone or a point
            // node alone is refused; a node carrying both a page and a point keeps its incoming
            // value.
            if (e.Application != null)
            {
                e.CanExecute = CanAddFolder();
            }
            else if (e.Folder != null)
            {
                e.CanExecute = e.Folder.Type.AllowsPageAddOrRemove && CanAddPage(e.Folder);
            }
            else
            {
                if (e.Page != null && e.Point == null)
                {
                    e.CanExecute = false;
                }
                if (e.Point != null && e.Page == null) e.CanExecute = false;
            }
        }
        /// <summary>
        /// Function which controls the Remove operation requests.
        /// </summary>
        /// <param name="e"></param>
        private void PreviewRemove(FolderPageEventArgs e)
        {
            // The application node cannot be removed, and a folder follows its type's CanBeRemoved
            // flag. A page that is not a menu page must be hosted by a folder and then follows its
            // type's flag. Any point can be removed. A menu page node without a point matches none
            // of these branches and keeps its incoming value.
            if (e.Application != null)
            {
                e.CanExecute = false;
            }
            else if (e.Folder != null)
            {
                e.CanExecute = e.Folder.Type.CanBeRemoved;               
            }
            else if (e.Page != null && e.Page.Type.Id != PageTypeEnum.MENU_PAGE)
            {
                IFolder folder = FindFolder(e.Page);
                if (folder == null)
                    e.CanExecute = false;
                else
                    e.CanExecute = e.Page.Type.CanBeRemoved;
            }
            else if (e.Point != null)
                e.CanExecute = true;
        }
        /// <summary>
        /// Both arguments must be non-null. The point manager decides whether a replacement
        /// happens, and the designer is told only when it did; the explorer node for the hosting
        /// page is refreshed either way.
        /// </summary>
        private void ReplacePoint(IPage hostingPage,IPoint point)
        {
            if (point == null) throw new System.ArgumentNullException("No point is selected, can't replace associated item.");
            if (hostingPage == null) throw new System.ArgumentNullException("hostingPage can't be null, can't replace associated item.");
            bool replaced = mPointManager.ReplacePoint(point);
            if (replaced)
                mPageDesigner.ReplacePoint(point);
            mExplorer.UpdateSelectedItem(hostingPage);
        }

        private void Edit(FolderPageEventArgs e)
        {
            // Only point nodes are edited; folder and page properties are edited through the
            // editors instead.
            if (e.Point != null) EditPoint(e);         
        }

        private void EditPoint(FolderPageEventArgs e)
        {
            ShowEditPointDialog(e.HostingPage, e.Point);
        }

        private void ShowEditPointDialog(IPage hostingPage, IPoint point)
        {
            // The views are refreshed only when the dialog closes with OK, so a cancelled edit
            // leaves the explorer and the designer untouched.
            DialogResult result = mPointManager.EditPoint(point);
            if (result == DialogResult.OK)
            {
                mExplorer.UpdateSelectedItem(hostingPage);
                mPageDesigner.UpdateContents();
            }            
        }

        /// <summary>
        /// Each non-null member of the event is handled in turn: folder, page, point, then
        /// application. An event carrying several members therefore runs several branches, and the
        /// last one to set mSelectedItem wins.
        /// </summary>
        private void Select(FolderPageEventArgs e)
        {
            if (e.Folder != null)
            {
                Select(e.Folder);
            }
            if (e.Page != null)
            {
                // The page editor is reloaded only when the designer shows another page or a
                // folder is currently selected; otherwise only the point selection is cleared, and
                // that keeps the page from being reloaded on every click.
                if (e.Page != null)
                    if (mPageDesigner.Page != e.Page || (mSelectedItem is IFolder))
                        Select(e.Page);
                    else
                        mPageDesigner.SelectPoint(null);
            }
            if (e.Point != null)
            {
                // Example: clicking a point on page P while a folder is selected first loads P
                // through Select(IPage), and the point is selected afterwards in the designer now
                // showing P.
                if ((mPageDesigner.Page != e.HostingPage) || (mSelectedItem is IFolder))
                    if (e.HostingPage != null)
                        Select(e.HostingPage);
                mPageDesigner.SelectPoint(e.Point);
            }
            if (e.Application != null)
            {
                // Selecting the application node shows both banners, makes the application the
                // selected item and empties the designer.
                SetContent(true);
                mSelectedItem = e.Application;
                mPageDesigner.Page = null;
                mPageDesigner.UpdateContents();
                                   
            }
        }
        /// <summary>
        /// Sets the content of Folder and Page Editors according to mode specified.
        /// </summary>
        /// <param name="mode">True: application banner must be shown, false: no application banner</param>
        private void SetContent(bool mode)
        {
            // True shows the application banner on both editors; false hides it on both.
            if (mode) 
            {
                mFolderEditor.ShowBanner();
                mPageEditor.ShowBanner();               
            }
            else 
            {
                mFolderEditor.HideBanner();
                mPageEditor.HideBanner();
            }            
        }
        /// <summary>
        /// Loads a folder into the folder editor. mSelectedItem is set before the editor is filled,
        /// so editor change events raised while filling write into this folder and not into the
        /// previous selection.
        /// </summary>
        private void Select(IFolder folder)
        {
            SetContent(false);            
            mSelectedItem = folder;
            mFolderEditor.BeginInit();
            mFolderEditor.FolderName = folder.Name;
            mFolderEditor.FolderMenuName = folder.MenuName;
            mFolderEditor.LinkToMenu = folder.IsVisibleInMenu;
            mFolderEditor.AccountLevel = folder.PasswordLevel;
            // The editor shows the enable condition whose RelatedFolder is this folder, or null
            // when none is linked.
            mFolderEditor.EnableCondition = GetConditionFromFolder(folder);
            // Whether the link-to-menu option is enabled depends on the folder type, on menu
            // support and on how many menu items are left; see GetLinkToMenuState.
            mFolderEditor.SetLinkToMenuEnabled(GetLinkToMenuState(folder));
            mFolderEditor.SetInactiveButtons(folder.InactiveButtons);
            mFolderEditor.SetInactiveButtonsVisible(folder.Type.AllowsInactiveButtons);
            // Enabling conditions can be edited only when both the folder type and the display
            // support them.
            mFolderEditor.SetEnablingConditionEnabled(folder.Type.AllowsEnablingCondition && mApplication.Display.SupportsEnablingConditions);
            mFolderEditor.SetAccountLevelVisible(folder.Type.AllowsPwdProtection);
            // The account level can be changed only when the application has at least one account.
            mFolderEditor.SetAccountLevelEnabled(mApplication.Accounts.Count > 0);
            mFolderEditor.SetMenuNameVisible(mApplication.Display.SupportsMenus);
            // The menu name is checked before EndInit so the editor's error state matches the
            // newly loaded folder.
            ValidateFolderEditorContents();
            mFolderEditor.EndInit();
            mFolderEditor.Enabled = true;
            // FolderSelected is not raised while UpdateAccountsPresence or
            // UpdateSchedulersPresence rebuilds the explorer, because those set the suppression
            // flag around the rebuild.
            if (FolderSelected != null && !mSuppressFolderContextSelection)
                FolderSelected(this, EventArgs.Empty);
        }

      

        /// <summary>
        /// Loads a page into the page editor and the designer, with the same order as the folder
        /// case: mSelectedItem is set before the editor fields are filled.
        /// </summary>
        private void Select(IPage page)
        {
            SetContent(false);           
            mSelectedItem = page;
            mPageEditor.BeginInit();
            mPageEditor.PageName = page.Name;
            mPageEditor.Timeout = page.Timeout;
            mPageEditor.EntryState = page.EntryState;
            // The designer reached through the page editor is the same one that handles the point
            // commands, so this line decides which page those commands act on.
            mPageEditor.Designer.Page = page;
            mPageEditor.Enabled = true;
            // [FX 45084] Prevent Timeout/Delay controls from showing up for pages which campatibility doesn't support it
            bool visible = (page.Type.Id == PageTypeEnum.MENU_PAGE) ? 
                mApplication.Display.SupportsMenus : mApplication.Display.PagesInfo.SupportedTimeouts.Count > 0;
            mPageEditor.SetTimoutVisible(visible);
            String caption = (page.Type.Id == PageTypeEnum.MENU_PAGE) ? 
                        "Main Menu Timeout" : 
                        "Timeout";            
            mPageEditor.SetMenuCaption(caption);
            mPageEditor.EndInit();
            // PageSelected is raised, and the page fully redrawn, only when someone subscribes to
            // the event; with no subscriber the designer is not redrawn here.
            if (PageSelected != null)
            {
                PageSelected(this, EventArgs.Empty);
                mPageEditor.Designer.RedrawFullPage();
            }
        }
        /// <summary>
        /// Cuts the folder, page or point specified.
        /// </summary>
        /// <param name="e">Arguments specifying folder/page/point</param>
        private void Cut(FolderPageEventArgs e)
        {
            // Cut differs by item kind. A folder is taken out of the application at once and lives
            // only in mCopyItem until it is pasted. A page and a point stay where they are, and
            // PasteToPage removes them from their source. The page check below throws after
            // mCopyItem has already been replaced.
            if (e.Folder != null)
            {
                mCopyItem = new CopiedItem(e.Folder, true);
                e.SetTargetFolder(e.Folder);
                // reference doesn't need to be kept in folder collection, it belongs to copy item
                mApplication.Folders.Remove(e.Folder);
            }
            if (e.Page != null)
            {
                mCopyItem = new CopiedItem(e.Page, true);
                e.SetTargetPage(e.Page);
                IFolder folder = FindFolder(e.Page);
                if (folder == null)
                    throw new System.InvalidOperationException("Page is not part of any folder, can't cut.");
            }
            if (e.Point != null)
            {
                // The hosting page is recorded so the point can be removed from it when the cut is
                // pasted.
                mCopyItem = new CopiedItem(e.Point, e.HostingPage, true);
                e.SetTargetPoint(e.Point);
            }
            e.CanExecute = true;
        }
        /// <summary>
        /// Pastes contents of explorer node according to commands specified.
        /// </summary>
        /// <param name="e">Arguments of copy.</param>
        private void Paste(FolderPageEventArgs e)
        {
            // The application node receives folders. A folder node receives a folder or, through
            // PasteToPage, a page. A page node receives points through PasteToPage. After a cut
            // the clipboard is cleared, so a cut item is pasted once, while a copied item can be
            // pasted many times.
            if (e.Application != null) PasteFolder(e);
            if (e.Folder != null)
            {
                if (mCopyItem.Source is IFolder)
                    PasteFolder(e);
                else
                    PasteToPage(e);
            }
            if (e.Page != null) PasteToPage(e);
            if (mCopyItem.CutMode) mCopyItem = null;
        }
        /// <summary>
        /// Paste operation to page.
        /// </summary>
        /// <param name="e"></param>
        private void PasteToPage(FolderPageEventArgs e)
        {
            // The source folder is found before copying so a cut page can be removed from it
            // afterwards. Copy mode pastes a deep copy and cut mode a shallow one. Example: a page
            // cut from folder A and pasted on folder B is added to B as a shallow copy, then the
            // original is removed from A.
            IPage page = mCopyItem.Source as IPage;
            IFolder folder = FindFolder(page);
            eCloningMode mode = eCloningMode.Deep;
            if (mCopyItem.CutMode) mode = eCloningMode.Shallow;
            IPage newPage = null;
            if (page != null)
                newPage = (IPage)page.Copy(mode);
            if (newPage != null)
            {
                IFolder hostFolder = e.Folder; // current folder is the one passed by explorer (where user is pasting to too..
                // For a page pasted on a page node, the target folder is the one hosting that
                // page; a target that no folder hosts throws.
                if (hostFolder == null) hostFolder = FindFolder(e.Page);
                if (hostFolder == null) throw new System.InvalidOperationException("Page is not part of any folder, can't paste.");
                // The name is captured before Add and written back after it, so the pasted page
                // keeps the copied name whatever Add does to it.
                String preservedPageName = newPage.Name;
                hostFolder.Pages.Add(newPage);
                newPage.Name = preservedPageName;
                if (mCopyItem.CutMode)
                    if (folder != null) folder.Pages.Remove(page);
                e.SetTargetPage(newPage);
            }
            else
            {
                // When the clipboard does not hold a page it is treated as a point. A cut moves
                // the same point object off its recorded hosting page, and a copy adds a fresh
                // clone, so every paste of a copied point creates a new one. The designer then
                // switches to the target page.
                IPoint point = mCopyItem.Source as IPoint;
                IPoint newPoint;
                if (mCopyItem.CutMode)
                {
                    mCopyItem.HostingPage.Points.Remove(point);
                    newPoint = point;
                }
                else
                {
                    newPoint = (IPoint)point.Clone();
                }
                e.Page.Points.Add(newPoint);
                e.SetTargetPoint(newPoint);
                mPageDesigner.Page = e.Page;
                mPageDesigner.UpdateContents();
            }           
            e.CanExecute = true;
        }
        /// <summary>
        /// Copy mode pastes a deep copy and cut mode a shallow one; Cut has already removed the
        /// source from the application. The new folder is appended after all existing folders.
        /// </summary>
        private void PasteFolder(FolderPageEventArgs e)
        {
            IFolder folder = mCopyItem.Source as IFolder;
            eCloningMode mode = eCloningMode.Deep;
            if (mCopyItem.CutMode) mode = eCloningMode.Shallow;
            IFolder newFolder = (IFolder)folder.Copy(mode);
            mApplication.Folders.Add(newFolder);
            e.SetTargetFolder(newFolder);
            e.CanExecute = true;
        }
        /// <summary>
        /// A folder or a page is kept by reference and copied only at paste time, so edits made to
        /// the original before pasting show up in the copy. A point is cloned here instead, which
        /// freezes its state at copy time.
        /// </summary>
        private void Copy(FolderPageEventArgs e)
        {
            if (e.Folder != null)
            {
                mCopyItem = new CopiedItem(e.Folder);
                e.CanExecute = true;
            }
            else if (e.Page != null)
            {
                mCopyItem = new CopiedItem(e.Page);
                e.CanExecute = true;
            }
            else if (e.Point != null)
            {
                IPoint point = (IPoint)e.Point.Clone();
                mCopyItem = new CopiedItem(point);
                e.CanExecute = true;
            }
        }
       
        /// <summary>
        /// Every removal first asks for confirmation. Answering No removes nothing and leaves
        /// CanExecute untouched. The page branch handles only nodes without a point. A page that no
        /// folder hosts is left in place.
        /// </summary>
        private void Remove(FolderPageEventArgs e)
        {
            if (e.Folder != null)
            {
                String mesg = String.Format("Do you really want to remove folder \"{0}\"?", e.Folder.Name);
                DialogResult result = MessageBox.Show(mesg, "Remove folder", MessageBoxButtons.YesNo, MessageBoxIcon.Question);
                if (result == DialogResult.Yes)
                {
                    mApplication.Folders.Remove(e.Folder);
                    e.SetTargetFolder(e.Folder);
                    e.CanExecute = true;
                }
            }
            else if (e.Page != null && e.Point == null)
            {
                String mesg = String.Format("Do you really want to remove page \"{0}\"?", e.Page.Name);
                DialogResult result = MessageBox.Show(mesg, "Remove page", MessageBoxButtons.YesNo, MessageBoxIcon.Question);
                if (result == DialogResult.Yes)
                {
                    IFolder folder = FindFolder(e.Page);
                    if (folder != null)
                    {
                        folder.Pages.Remove(e.Page);
                        e.SetTargetPage(e.Page);
                        e.CanExecute = true;
                    }
                }
            }
            else if (e.Point != null)
            {
                // The point's data label and the hosting page's name fill the confirmation text,
                // so the event must carry a hosting page.
                String mesg = String.Format("Do you really want to remove \"{0}\" from '{1}'?", e.Point.DataPoint.PointLabel, e.HostingPage.Name);
                DialogResult result = MessageBox.Show(mesg, "Remove point", MessageBoxButtons.YesNo, MessageBoxIcon.Question);
                if (result == DialogResult.Yes)
                {
                    e.HostingPage.Points.Remove(e.Point);
                    e.SetTargetPoint(e.Point);
                    e.CanExecute = true;
                    // The point is taken off the page in the model first, then out of the
                    // designer's drawing.
                    mPageDesigner.RemovePoint(e.Point);
                }
            }
        }

        /// <summary>
        /// The application node gets a new folder appended from the factory. A folder or a page
        /// node gets a new page in that folder, or in the folder hosting the page. A page that no
        /// folder hosts throws.
        /// </summary>
        private void Add(FolderPageEventArgs e)
        {
            if (e.Application != null)
            {
                IFolder folder = mFactory.CreateFolder();
                folder.Name = folder.Name;
                mApplication.Folders.Add(folder);
                e.SetTargetFolder(folder);
                e.CanExecute = true;
            }
            else if (e.Folder != null || e.Page != null)
            {
                IFolder folder = e.Folder;
                if (folder == null) folder = FindFolder(e.Page);
                if (folder == null) throw new System.InvalidOperationException("Page is not hosted on a folder.");
                IPage page = mFactory.CreatePage();
                // The page is added to its folder before its name is set.
                folder.Pages.Add(page);
                page.Name = page.Name;
                e.SetTargetPage(page);
                e.CanExecute = true;
            }
        }

      
        /// <summary>
        /// With no destination, any folder except a Menu folder may be moved, and any other item
        /// may too. Dropping an item on itself is refused. Pages can be moved only among pages of
        /// the same folder, and folders only onto a folder that is not a Menu folder. Any other
        /// pair must share the same runtime type.
        /// </summary>
        void mExplorer_PreviewMoveCommand(object sender, MoveCommandEventArgs e)
        {
            if (e.Source is IFolder && e.Destination == null)
            {
                e.CanExecute = (e.Source as IFolder).Type.Id != FolderTypeEnum.Menu;
            }
            else if (e.Destination == null)
            {
                e.CanExecute =  true;
            }            
            else if (e.Destination == e.Source)
            {
                e.CanExecute = false;
            }
            else if (e.Source is IPage && e.Destination is IPage)
            {
                e.CanExecute = IsPageOnSameFolder((IPage)e.Source, (IPage)e.Destination);
            }
            else if (e.Source is IFolder && e.Destination is IFolder)
            {
                e.CanExecute = (e.Destination as IFolder).Type.Id != FolderTypeEnum.Menu;
            }
            else
                e.CanExecute = e.Source.GetType() == e.Destination.GetType();

        }

        /// <summary>
        /// Both casts assume the preview allowed only matching source and destination kinds; a
        /// mismatched destination makes the cast throw.
        /// </summary>
        void mExplorer_MoveCommand(object sender, MoveCommandEventArgs e)
        {
            if (e.Source is IFolder)
            {
                IFolder source = (IFolder)e.Source;
                IFolder destination = (IFolder)e.Destination;
                MoveFolder(source, destination);
            }
            if (e.Source is IPage)
            {
                IPage source = (IPage)e.Source;
                IPage destination = (IPage)e.Destination;
                MovePage(source,destination);
            }
            e.CanExecute = true;
        }
        /// <summary>
        /// Functional implementation for folder repositioning.
        /// </summary>
        /// <param name="sourceFolder">Folder source of movement.</param>
        /// <param name="destinationFolder">Destination folder, after which the source has to be positioned.</param>
        private void MoveFolder(IFolder sourceFolder, IFolder destinationFolder)
        {
            // The destination index is read before the source is removed. Example: folders
            // [A,B,C]. Moving A onto C gives index 2, removal leaves [B,C], and the insert gives
            // [B,C,A]. Moving C onto A gives index 0 and the result [C,A,B]. The folder therefore
            // lands after the destination when moved down and before it when moved up.
            int position = mApplication.Folders.IndexOf(destinationFolder);
            if (position == -1) throw new ArgumentException("Destination folder not found on application folder, can't complete move operation.");
            // The remove and the insert are wrapped in FreezeEvents and UnFreezeEvents on the
            // folder list.
            mApplication.Folders.FreezeEvents();
            mApplication.Folders.Remove(sourceFolder);
            mApplication.Folders.Insert(position, sourceFolder);
            mApplication.Folders.UnFreezeEvents();
        }
        /// <summary>
        /// Finds folder containing the page specified.
        /// </summary>
        /// <param name="page">Page to look for, must not be null.</param>
        /// <returns>IFolder object found or null if page is not hosted.</returns>
        private IFolder FindFolder(IPage page)
        {
            // Returns the first folder whose page list contains the page, or null when no folder
            // hosts it. The linear scan runs on every call.
            foreach (IFolder folder in mApplication.Folders)
            {
                if (folder.Pages.IndexOf(page) >= 0) return folder;
            }
            return null;
        }
        /// <summary>
        /// Returns true if operator is authorized to add a new folder.
        /// </summary>
        /// <returns>True if authorized, false if not.</returns>
        private bool CanAddFolder()
        {
            // The count must stay strictly below MaxFolders. Example: with a limit of 10 and 10
            // folders, no folder can be added.
            return mApplication.Folders.Count < mApplication.Display.FoldersInfo.MaxFolders;
        }
        /// <summary>
        /// return true if operator is authorized to add a new page.
        /// </summary>
        /// <param name="folder">Folder on which page has to be added.</param>
        /// <returns>True if authorized, false if not.</returns>
        private bool CanAddPage(IFolder folder)
        {
            // The folder's own type sets the page limit and must also allow adding pages.
            return (folder.Pages.Count < folder.Type.MaxPagesInFolder) && folder.Type.AllowsPageAddOrRemove;
        }

        /// <summary>
        /// Returns true if source page and destination page are on same folder.
        /// </summary>
        /// <param name="sourcePage"></param>
        /// <param name="destinationPage"></param>
        /// <returns></returns>
        private bool IsPageOnSameFolder(IPage sourcePage, IPage destinationPage)
        {
            // The first folder containing the source page decides the result. A source page that
            // no folder hosts gives false.
            foreach (IFolder folder in mApplication.Folders)
            {
                if (folder.Pages.Contains(sourcePage)) return folder.Pages.Contains(destinationPage);
            }
            return false;
        }
        /// <summary>
        /// Functional implementation for page repositioning.
        /// </summary>
        /// <param name="sourcePage">Source page to be moved.</param>
        /// <param name="destinationPage">Destination page, after which the source has to be positioned.</param>
        private void MovePage(IPage sourcePage, IPage destinationPage)
        {
            // Uses the same index arithmetic as MoveFolder, but inside the hosting folder's page
            // list and without freezing events.
            IFolder hostingFolder = FindFolder(sourcePage);
            if (hostingFolder == null) throw new InvalidOperationException("Page is not hosted on a folder.");
            int position = hostingFolder.Pages.IndexOf(destinationPage);
            if (position == -1) throw new ArgumentException("Destination page not found on application folder, can't complete move operation.");
            hostingFolder.Pages.Remove(sourcePage);
            hostingFolder.Pages.Insert(position, sourcePage);
        }

        /// <summary>
        /// Returns true if linking to menu will be enableds, false if not.
        /// </summary>
        /// <param name="folder">Folder related to operation.</param>
        /// <returns>True if linkage is enabled false if not.</returns>
        private bool GetLinkToMenuState(IFolder folder)
        {
            // A folder already shown in the menu keeps the option enabled even when the menu is
            // full, so it can still be unlinked. Any other folder needs CountMenuItems below
            // MaxMenuItems.
            if (!folder.Type.AllowsSendToMenu) return false;
            if (!mApplication.Display.SupportsMenus) return false;           
            if (folder.IsVisibleInMenu) return true;
            return (mApplication.CountMenuItems() < mApplication.Display.FoldersInfo.MaxMenuItems);
        }

        private IEnableCondition GetConditionFromFolder(IFolder folder)
        {
            // A condition is linked to a folder through its RelatedFolder; the first match is
            // returned, and null when none matches.
            foreach (IEnableCondition condition in mApplication.EnableConditions)
            {
                if (condition.RelatedFolder == folder) return condition;
            }
            return null;
        }
        #endregion

        #region Editor Event Handling
        /// <summary>
        /// The cast assumes the selected item is a folder. The menu name is checked first, then the
        /// name, menu name and menu link are copied into the folder, the tree node is refreshed,
        /// and the folder editor's condition list is rebuilt.
        /// </summary>
        void mEditor_FolderStatusChanged(object sender, EventArgs e)
        {
            IFolder folder = (IFolder)mSelectedItem;
            ValidateFolderEditorContents();
            folder.Name = mFolderEditor.FolderName;
            folder.MenuName = mFolderEditor.FolderMenuName;
            folder.IsVisibleInMenu = mFolderEditor.LinkToMenu;
            mExplorer.UpdateSelectedItem(folder);
            RefreshView();
        }

        void mEditor_ButtonUnSelected(object sender, ButtonSelectionEventArgs e)
        {
            IFolder folder = mSelectedItem as IFolder;
            if (folder != null)
            {
              // A deselected button is taken out of the folder's inactive buttons, and a selected
              // one is added; both handlers throw when a folder is not the current selection.
              folder.InactiveButtons.Remove(e.Button);
            }
            else
                throw new InvalidOperationException("Button unselection is not admitted when selected item is not folder.");
        }

        void mEditor_ButtonSelected(object sender, ButtonSelectionEventArgs e)
        {
            IFolder folder = mSelectedItem as IFolder;
            if (folder != null)
            {
                folder.InactiveButtons.Add(e.Button);
            }
            else 
                throw new InvalidOperationException("Button selection is not admitted when selected item is not folder.");
        }

        /// <summary>
        /// Keeps one condition per folder through RelatedFolder. Example: folder F is linked to C1
        /// and the user picks C2, which belongs to folder G. After a Yes, C1 is unlinked and C2
        /// points to F, so G has no condition; after a No, the editor goes back to C1.
        /// </summary>
        void mEditor_EnabledConditionChanged(object sender, EventArgs e)
        {
            IFolder folder = mSelectedItem as IFolder;
            if (folder != null)
            {
                IEnableCondition editorCond = mFolderEditor.EnableCondition;
                IEnableCondition folderCond = GetConditionFromFolder(folder);
                if (folderCond == editorCond) return;
                // Choosing no condition unlinks the current one; since the two differ, the
                // folder's condition is not null here.
                if (editorCond == null)
                {
                    folderCond.RelatedFolder = null;
                }
                else
                {
                    if (editorCond.RelatedFolder != null && editorCond.RelatedFolder != folder)
                    {
                        String message = String.Format("Condition \"{0}\" is associated with folder \"{1}\", would you like to move association to this folder ?", editorCond.Name, editorCond.RelatedFolder.Name);
                        DialogResult result = MessageBox.Show(message, "Move association", MessageBoxButtons.YesNo, MessageBoxIcon.Question);
                        if (result == DialogResult.No)
                        {
                            // Refusing the move puts the editor back on the folder's current
                            // condition and leaves all links unchanged.
                            mFolderEditor.EnableCondition = folderCond;
                            return;
                        }
                    }
                    // The old condition is unlinked before the new one is attached.
                    if (folderCond != null) folderCond.RelatedFolder = null;
                    editorCond.RelatedFolder = folder;
                }
            }
        }

        void mEditor_AccountLevelChanged(object sender, EventArgs e)
        {
            OnAccountLevelChanged();
        }
        void OnAccountLevelChanged()
        {
            IFolder folder = mSelectedItem as IFolder;
            if (folder != null)
            {
                // Only a folder selection takes the new password level; with any other selection
                // the change is ignored. The tree node is refreshed afterwards.
                folder.PasswordLevel = mFolderEditor.AccountLevel;
                mExplorer.UpdateSelectedItem(folder);
            }
        }

        private void ValidateFolderEditorContents()
        {
            // The menu name is marked valid exactly when it is not null or empty.
            mFolderEditor.ValidateFolderMenuName(!String.IsNullOrEmpty(mFolderEditor.FolderMenuName));            
        }

        void mPageEditor_PageStatusChanged(object sender, EventArgs e)
        {
            // The cast assumes the selected item is a page. The name, timeout and entry state are
            // copied from the editor, then the page's tree node is refreshed.
            IPage page = (IPage)mSelectedItem;
            if (page != null)
            {
                page.Name = mPageEditor.PageName;
                page.Timeout = mPageEditor.Timeout;
                page.EntryState = mPageEditor.EntryState;
                mExplorer.UpdateSelectedItem(page);
            }
        }
        #endregion

        #region Public
        /// <summary>
        /// Causes all view to be updated.
        /// </summary>
        internal void RefreshView()
        {
            // Only the folder editor's condition list is refreshed.
            mFolderEditor.RefreshConditions();
        }
        /// <summary>
        /// Selects home page folder.
        /// </summary>
        internal void SelectHomePage()
        {
            mExplorer.SelectHomePage();
        }                

        /// <summary>
        /// Pastes designer points according to command type current settings.
        /// </summary>
        /// <param name="e">Arguments of event.</param>
        private void PasteDesignerPoints(PageDesignerEventArgs e)
        {
            // Every clipboard point is shifted by the offset from the selection origin to the
            // mouse and added to the page shown in the designer. Example: origin (10,10) and mouse
            // (60,30) move every label by (50,20). In cut mode the points leave their source page,
            // that page's node is refreshed and the clipboard is emptied, so a cut pastes once. In
            // copy mode each paste adds new clones and the clipboard is kept.
            IPoint newPoint;
            int x = e.MouseLocation.X - e.SelectionOrigin.X;
            int y = e.MouseLocation.Y - e.SelectionOrigin.Y;           

            foreach (IPoint point in mCopiedItems)
            {
                if (mCopiedItems.CutMode)
                {
                    newPoint = point;
                    mCopiedItems.HostingPage.Points.Remove(point);
                }
                else
                {
                    newPoint = (IPoint)point.Clone();
                }
                PastePoint(newPoint, e.MouseLocation, x, y);              
            }
            if (mCopiedItems.CutMode) 
            {
                mExplorer.UpdatePage(mCopiedItems.HostingPage);
                mCopiedItems.Clear();
            }
            mExplorer.UpdateSelectedItem(mPageDesigner.Page);
            mPageDesigner.RedrawFullPage();
            
        }
        /// <summary>
        /// Pastes a single point using delta displacement and location.
        /// </summary>
        /// <param name="point">Actual point to be pasted</param>
        /// <param name="location">Actual location</param>
        /// <param name="x">Displacement in x.</param>
        /// <param name="y">Displacement in y.</param>
        private void PastePoint(IPoint point, Location location, int x, int y)
        {
            // The new label position is the current label position plus the delta, used as is for
            // text points.
            Location pLocation = new Location(point.PointLabel.CurrentLocation.X + x, point.PointLabel.CurrentLocation.Y + y);
            INumericPoint numericPoint;
            // For the listed value types the label, the value label and, for numeric points, the
            // unit label are each moved by the same delta. A text point is moved as a whole to the
            // new label position. Point types not listed are added without moving.
            switch (point.Type.Id)
            {
                case PointTypeEnum.N1:
                case PointTypeEnum.N2:
                case PointTypeEnum.N4:
                case PointTypeEnum.Float:
                case PointTypeEnum.Enum:
                case PointTypeEnum.System:
                case PointTypeEnum.Preference:
                case PointTypeEnum.Date:
                case PointTypeEnum.Time:
                    {
                        point.PointLabel.Move(pLocation.X, pLocation.Y);
                        point.PointValueLabel.Move(point.PointValueLabel.CurrentLocation.X + x, point.PointValueLabel.CurrentLocation.Y + y);
                        if (point is INumericPoint)
                        {
                            numericPoint = point as INumericPoint;
                            numericPoint.UoMLabel.Move(numericPoint.UoMLabel.CurrentLocation.X + x, numericPoint.UoMLabel.CurrentLocation.Y + y);
                        }
                        break;
                    }
                case PointTypeEnum.Text:
                    {
                        point.MoveTo(pLocation);
                        break;
                   }
            }
            // The point goes on the page the designer shows, whichever page it was copied from.
            mPageDesigner.Page.Points.Add(point);
        }
        #endregion

        public override void UpdateAccountLevels()
        {
            // The editor's password levels are synchronized first, then every folder's node icon
            // in the explorer is refreshed.
            mFolderEditor.SyncronizeAccountLevels();
            ResetAllFolders();
        }

        /// <summary>
        /// function to reset folders control.
        /// </summary>        
        private void ResetAllFolders()
        {
            foreach (IFolder f in mApplication.Folders) {  mExplorer.UpdateFolderNodeIcon(f);  }
        }


        #region PresenterBase implementation
        public override bool HasErrors
        {
            get
            {

                // Errors come from the folder editor, or from any folder the application reports
                // as having no page.
                bool errors = mFolderEditor.HasErrors;
                if (errors) return true;
                JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IFolder> errorFolders=mApplication.CheckFoldersConsistency(FoldersErrors.FolderWithNoPage);
                return errorFolders.Count > 0;
                }
        }

        public override void Reload()
        {
            // Reloads the same contents the constructor loads, without subscribing the handlers
            // again, then selects the home page.
            mExplorer.SetContent(mApplication);
            mPageEditor.SetContents(mApplication.Display.PagesInfo.SupportedTimeouts, mApplication.Display.PagesInfo.SupportedEntryStates, mApplication.Display.CharactersInfo);
            mFolderEditor.SetContents(mApplication.EnableConditions, mApplication.AvailablePasswordLevels, mApplication.Display.ButtonsInfo.SupportedButtons, mApplication.Display.CharactersInfo, mApplication.Display.FoldersInfo.MaxMenuNameLength);
            mExplorer.SelectHomePage();
        }

        public override string Name
        {
            get
            {
                StringBuilder builder = new StringBuilder();
                JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IFolder> foldersInErrors = mApplication.CheckFoldersConsistency(FoldersErrors.FolderWithNoPage);
                // Returns the plain title when no folder is empty; otherwise it lists the empty
                // folders. Example: empty folders "A" and "B" give "A, B are empty.", and "A"
                // alone gives "A is empty.".
                if (foldersInErrors.Count == 0) return "Folders and Pages";
                int count = 0;
                foreach(IFolder folder in foldersInErrors)
                {
                  // The counter is tested before it increments, so only the first name goes in
                  // without a leading comma.
                  if (count++ == 0) builder.AppendFormat("{0}", folder.Name);
                  else builder.AppendFormat(", {0}", folder.Name);
                }
                String extraString = foldersInErrors.Count == 1 ? " is empty." : " are empty.";
                builder.Append(extraString);                
                return builder.ToString();
            }
        }
        #endregion
        #region Internal Functions
        /// <summary>
        /// Function causing explorer to synchronize itself according to account presence.
        /// </summary>
        internal void UpdateAccountsPresence()
        {
            // The flag stays set for the whole explorer rebuild, so folder selections made during
            // it update the editor without raising FolderSelected.
            mSuppressFolderContextSelection = true;
            mExplorer.UpdateContents();
            mSuppressFolderContextSelection = false;
        }
        /// <summary>
        /// Function causing explorer to synchronize itself according to schedulers presence.
        /// </summary>
        internal void UpdateSchedulersPresence()
        {
            mSuppressFolderContextSelection = true;
            mExplorer.UpdateContents();
            mSuppressFolderContextSelection = false;
        }
        #endregion
        /// <summary>
        /// Sends a PageRenamed event if required.
        /// </summary>
        protected void OnPageRenamed()
        {
            // Raised after a page rename from the explorer, once the model and the page editor
            // hold the new name.
            if (PageRenamed != null) PageRenamed(this, EventArgs.Empty);
        }
    }
}
