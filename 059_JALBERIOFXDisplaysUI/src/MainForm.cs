/*
 * Provides the main editing window for a display application: a navigation pane of explorers on
 * the left and a stack of editors on the right, with OK, Cancel and Apply at the bottom. The
 * public constructor creates a MainPresenter first and then nine area presenters that share its
 * Application object. It links their events to each other and registers them in
 * PresenterCollection. Navigation clicks raise SelectionChanged, while folder and page selections
 * from the presenter call SelectContext. SelectContext uses three shared fields:
 * mFoldersOrConditionsArea, mActiveFolderOrPageArea and mActiveEditor. Clicking OK or Cancel sets
 * btnOKCancelClicked, and FormClosing reads it to decide whether to ask before closing.
 */
using System;
using System.Windows.Forms;
using DevComponents.DotNetBar;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Folders;
using JALBERIO.FX.Displays.UI.Controls;
using JALBERIO.FX.Displays.UI.Properties;


namespace JALBERIO.FX.Displays.UI
{
    public class MainForm : Form, IMainView
    {
        #region Fields & Properties
        private System.ComponentModel.IContainer components = null;
        /// <summary>
        /// Records which tab of the folder pane is showing, Folder or EnablingCondition.
        /// foldersConditionContainer_SelectedTabChanged sets it, and SelectContext reads it to
        /// redirect folder and page selections.
        /// </summary>
        private AreaType mFoldersOrConditionsArea = AreaType.Folder;
        /// <summary>
        /// Remembers whether a folder or a page was last shown in the Layout tab, so reselecting
        /// the folder pane or the Layout tab can return to it. It stays Nothing until SelectContext
        /// first handles Folder or Page.
        /// </summary>
        private AreaType mActiveFolderOrPageArea = AreaType.Nothing;
        /// <summary>
        /// Becomes true only in btnApply_Click and is read through ApplyPressed.
        /// </summary>
        private bool mApplyPressed = false;

        /// <summary>
        /// Runs InitializeComponent before anything else, because every control field is created
        /// there. Five editors are then hidden. The others keep their designer visibility until
        /// SelectContext brings one to the front.
        /// </summary>
        private MainForm()
        {
            InitializeComponent();

            folderEditor.Visible = false;
            pageEditor.Visible = false;
            buttonEditor.Visible = false;
            ledEditor.Visible = false;
            accountEditor.Visible = false;
            btnOKCancelClicked = false;
        }

        /// <summary>
        /// MainPresenter must be created first, because each area presenter is built from its
        /// Application. The constructor wires cross-presenter events and registers the presenters.
        /// SelectHomePage runs last, so the PageSelected and FolderSelected handlers are already
        /// attached when it runs.
        /// </summary>
        public MainForm(IDisplayApplication displayApplication)
            : this()
        {
            mMainPresenter = new MainPresenter(this, displayApplication);
            mMainPresenter.SuspendEventHandlers += mMainPresenter_SuspendEventHandlers;
            mMainPresenter.ResumeEventHandlers += mMainPresenter_ResumeEventHandlers;
            mFoldersPagePresenter = new FoldersPagePresenter(mMainPresenter.Application, folderExplorer, folderEditor, pageEditor, null);
            mFoldersPagePresenter.PageSelected += mFoldersPagePresenter_PageSelected;
            mFoldersPagePresenter.FolderSelected += mFoldersPagePresenter_FolderSelected;
            mFoldersPagePresenter.PageRenamed += mFoldersPagePresenter_PageRenamed;
            mButtonPresenter = new ApplicationButtonsPresenter(mMainPresenter.Application, buttonsExplorer, buttonEditor, new ButtonsSelectorForm());
            mLedPresenter = new ApplicationLedPresenter(mMainPresenter.Application, ledsExplorer, ledEditor);
            mAccountsPresenter = new AccountsPresenter(mMainPresenter.Application, accountsExplorer, accountEditor);
            mAccountsPresenter.AccountListChanged += mMainPresenter.UpdateAccountsLevel;
            mAccountsPresenter.AccountsCreated += mMainPresenter.UpdateAccountsPresence;
            mAccountsPresenter.AccountsDeleted += mMainPresenter.UpdateAccountsPresence;
            mEnablingConditionsPresenter = new EnablingConditionsPresenter(mMainPresenter.Application, enablingConditionsExplorer, enablingConditionEditor);
            mEnablingConditionsPresenter.EnablingConditionsChanged += mEnablingConditionsPresenter_EnablingConditionsChanged;
            mEventsPresenter = new EventsPresenter(mMainPresenter.Application, eventsEditor);
            mSchedulersPresenter = new SchedulersPresenter(mMainPresenter.Application, schedulersEditor);
            mSchedulersPresenter.SchedulersCreated += mMainPresenter.UpdateSchedulersPresence;
            mSchedulersPresenter.SchedulersDeleted += mMainPresenter.UpdateSchedulersPresence;
            mTrendsPresenter = new TrendsPresenter(mMainPresenter.Application, trendsEditor);
            mLanguagesPresenter = new LanguagesPresenter(mMainPresenter.Application, languagesExplorer, languagesEditor);
            // Registration order is the order ReLoadApplication uses when it reloads the
            // presenters.
            mMainPresenter.PresenterCollection.Add(mFoldersPagePresenter);
            mMainPresenter.PresenterCollection.Add(mButtonPresenter);
            mMainPresenter.PresenterCollection.Add(mLedPresenter);
            mMainPresenter.PresenterCollection.Add(mAccountsPresenter);
            mMainPresenter.PresenterCollection.Add(mEnablingConditionsPresenter);
            mMainPresenter.PresenterCollection.Add(mEventsPresenter);
            mMainPresenter.PresenterCollection.Add(mSchedulersPresenter);
            mMainPresenter.PresenterCollection.Add(mTrendsPresenter);
            mMainPresenter.PresenterCollection.Add(mLanguagesPresenter);
            // Replaces the designer title with the application's name.
            Text = mMainPresenter.Application.Name;

            mFoldersPagePresenter.SelectHomePage();
        }

        /// <summary>
        /// A renamed page is passed on to the LED presenter, which refers to pages.
        /// </summary>
        private void mFoldersPagePresenter_PageRenamed(object sender, EventArgs e)
        {
            mLedPresenter.PageRenamed();
        }

        private void mAccountsPresenter_AccountListChanged(object sender, EventArgs e)
        {
            mMainPresenter.UpdateAccountLevels();
        }

        /// <summary>
        /// Only the button and LED presenters take part in suspend and resume.
        /// </summary>
        void mMainPresenter_ResumeEventHandlers(object sender, EventArgs e)
        {
            mButtonPresenter.ResumeEventHandlers();
            mLedPresenter.ResumeEventHandlers();
        }

        void mMainPresenter_SuspendEventHandlers(object sender, EventArgs e)
        {
            mButtonPresenter.SuspendEventHandlers();
            mLedPresenter.SuspendEventHandlers();
        }

        /// <summary>
        /// After enabling conditions change, the main presenter resynchronises the folder view
        /// through the folders presenter.
        /// </summary>
        private void mEnablingConditionsPresenter_EnablingConditionsChanged(object sender, EventArgs e)
        {
            mMainPresenter.SyncronizeFolderView(mFoldersPagePresenter);
        }

        /// <summary>
        /// Folder and page selections made in the folder explorer go straight to SelectContext,
        /// which picks the editor.
        /// </summary>
        private void mFoldersPagePresenter_FolderSelected(object sender, EventArgs e)
        {
            SelectContext(AreaType.Folder);
        }

        private void mFoldersPagePresenter_PageSelected(object sender, EventArgs e)
        {
            SelectContext(AreaType.Page);
        }

        /// <summary>
        /// Raised only through OnSelectionChanged, from the navigation-pane clicks in
        /// HandleContextSelection.
        /// </summary>
        public event EventHandler<SelectionChangedEventArgs> SelectionChanged;

        private FoldersPagePresenter mFoldersPagePresenter;
        private ApplicationButtonsPresenter mButtonPresenter;
        private ApplicationLedPresenter mLedPresenter;
        private AccountsPresenter mAccountsPresenter;
        private EnablingConditionsPresenter mEnablingConditionsPresenter;
        private EventsPresenter mEventsPresenter;
        private SchedulersPresenter mSchedulersPresenter;
        private TrendsPresenter mTrendsPresenter;
        private LanguagesPresenter mLanguagesPresenter;
        /// <summary>
        /// The editor currently in front. It is null until SelectContext first matches a case, and
        /// CommitPendingEditings compares against it.
        /// </summary>
        private Control mActiveEditor;
        private MainPresenter mMainPresenter;
        #endregion


        #region Public Methods
        /// <summary>
        /// Pending scheduler edits are committed while mActiveEditor still points at the editor
        /// being left. The area is then mapped to one editor and raised to the front. An area with
        /// no case, such as Nothing, leaves the previous editor in front.
        /// </summary>
        public void SelectContext(AreaType contextType)
        {
            CommitPendingEditings();

            // Context must not be changed when the Folder/Pages container is changed
            if (contextType == AreaType.Page || contextType == AreaType.Folder)
            {
                // Example: while the Conditions tab is shown, a FolderSelected event arrives as
                // Folder and becomes EnablingCondition. The condition editor stays in front and
                // mActiveFolderOrPageArea keeps its old value.
                if (mFoldersOrConditionsArea == AreaType.EnablingCondition)
                    contextType = AreaType.EnablingCondition;
            }

            // change context
            switch (contextType)
            {
                case AreaType.Folder:
                    mActiveEditor = folderEditor;
                    mActiveFolderOrPageArea = AreaType.Folder;
                    break;
                case AreaType.Page:
                    mActiveEditor = pageEditor;
                    // The page designer is refreshed on every switch to the page editor, before it
                    // becomes visible.
                    pageEditor.Designer.UpdateContents();
                    mActiveFolderOrPageArea = AreaType.Page;
                    break;
                case AreaType.Button:
                    mActiveEditor = buttonEditor;
                    break;
                case AreaType.Led:
                    mActiveEditor = ledEditor;
                    break;
                case AreaType.Accounts:
                    mActiveEditor = accountEditor;
                    break;
                case AreaType.EnablingCondition:
                    mActiveEditor = enablingConditionEditor;
                    break;
                case AreaType.Events:
                    mActiveEditor = eventsEditor;
                    break;
                case AreaType.Schedulers:
                    mActiveEditor = schedulersEditor;
                    break;
                case AreaType.Trends:
                    mActiveEditor = trendsEditor;
                    break;
                case AreaType.Languages:
                    mActiveEditor = languagesEditor;
                    // Languages are refreshed from the presenter each time the Languages editor is
                    // chosen.
                    mLanguagesPresenter.Update();
                    break;
            }

            // Nothing is hidden here, so the previous editor stays underneath. Its Visible flag is
            // left as it was. No editor is active yet when the Layout pane is reselected before any
            // folder or page was shown (a display without a Menu folder has no home page).
            if (mActiveEditor == null)
                return;
            // Both steps are needed: BringToFront sets the stacking order, and Visible undoes the
            // hiding done in the private constructor.
            mActiveEditor.BringToFront();
            mActiveEditor.Visible = true;
        }
        #endregion

        #region Public Properties

        /// <summary>
        /// These paired properties map view flags onto the navigation buttons. Visible hides a
        /// button, and Enabled leaves it shown but unclickable.
        /// </summary>
        public bool UserAccountsVisible
        {
            get
            {
                return this.btnAccounts.Visible;
            }
            set
            {
                this.btnAccounts.Visible = value;
            }
        }

        /// <summary>
        /// Toggles the Conditions tab inside the folder pane, not a navigation button.
        /// </summary>
        public bool EnablingConditionsVisible
        {
            get { return tabConditions.Visible; }
            set { tabConditions.Visible = value; }
        }

        public bool ButtonsVisible
        {
            get
            {
                return this.btnButtons.Visible;
            }
            set
            {

                this.btnButtons.Visible = value;
            }
        }

        public bool LedsVisible
        {
            get
            {
                return this.btnLeds.Visible;
            }
            set
            {
                this.btnLeds.Visible = value;
            }
        }

        public bool EventsEnabled
        {
            get { return btnEvents.Enabled; }
            set { btnEvents.Enabled = value; }
        }

        public bool EventsVisible
        {
            get { return btnEvents.Visible; }
            set { btnEvents.Visible = value; }
        }

        public bool SchedulersEnabled
        {
            get { return btnSchedulers.Enabled; }
            set { btnSchedulers.Enabled = value; }
        }

        public bool SchedulersVisible
        {
            get { return btnSchedulers.Visible; }
            set { btnSchedulers.Visible = value; }
        }

        public bool TrendsEnabled
        {
            get { return btnTrends.Enabled; }
            set { btnTrends.Enabled = value; }
        }

        public bool TrendsVisible
        {
            get { return btnTrends.Visible; }
            set { btnTrends.Visible = value; }
        }

        /// <summary>
        /// Reload application
        /// </summary>
        public void ReLoadApplication()
        {
            // Calls Reload on all presenters in PresenterCollection, in the order they were added.
            foreach (PresenterBase presenter in mMainPresenter.PresenterCollection)
            {
                presenter.Reload();
            }
        }

        public bool ApplyPressed
        {
            get { return mApplyPressed; }
        }
        #endregion
        #region Events

        /// <summary>
        /// If nothing is subscribed, the selection is dropped without error.
        /// </summary>
        internal void OnSelectionChanged(AreaType areaType)
        {
            if (SelectionChanged != null) SelectionChanged(this, new SelectionChangedEventArgs(areaType));
        }
        #endregion
        #region EventHandler

        private void mainBar_TabIndexChanged(object sender, EventArgs e)
        {

        }

        /// <summary>
        /// Shared Click handler for all eight navigation buttons. It reads the selected panel's
        /// name rather than the sender and raises SelectionChanged instead of calling
        /// SelectContext. The folder pane reports mActiveFolderOrPageArea, so it can be Folder,
        /// Page or Nothing, and unknown names are ignored.
        /// </summary>
        private void HandleContextSelection(object sender, EventArgs e)
        {
            switch (contextExplorer.SelectedPanel.Name)
            {
                case "folderPane":
                    OnSelectionChanged(mActiveFolderOrPageArea);
                    break;
                case "ledPane":
                    OnSelectionChanged(AreaType.Led);
                    break;
                case "buttonsPane":
                    OnSelectionChanged(AreaType.Button);
                    break;
                case "accountsPane":
                    OnSelectionChanged(AreaType.Accounts);
                    break;
                case "eventsPane":
                    OnSelectionChanged(AreaType.Events);
                    break;
                case "schedulersPane":
                    OnSelectionChanged(AreaType.Schedulers);
                    break;
                case "trendsPane":
                    OnSelectionChanged(AreaType.Trends);
                    break;
                case "languagesPane":
                    OnSelectionChanged(AreaType.Languages);
                    break;
            }
        }

        /// <summary>
        /// The area field is updated before SelectContext runs, because SelectContext reads it to
        /// redirect. Example: returning to Layout after a page was shown reselects Page, so the
        /// page editor comes back.
        /// </summary>
        private void foldersConditionContainer_SelectedTabChanged(object sender, TabStripTabChangedEventArgs e)
        {
            if (e.NewTab.Name == "tabFolders")
            {
                mFoldersOrConditionsArea = AreaType.Folder;
                SelectContext(mActiveFolderOrPageArea);
            }
            if (e.NewTab.Name == "tabConditions")
            {
                mFoldersOrConditionsArea = AreaType.EnablingCondition;
                SelectContext(AreaType.EnablingCondition);
            }
        }

        /// <summary>
        /// If ApplyChanges returns false, DialogResult is not set and the window stays open.
        /// </summary>
        private void btnOk_Click(object sender, EventArgs e)
        {
            bool result = mMainPresenter.ApplyChanges();

            // The flag is set even when applying fails. After that, closing the window does not
            // ask for confirmation. It is set first: under Mono the modal form closes as soon as
            // DialogResult is set.
            btnOKCancelClicked = true;
            if (result)
                DialogResult = DialogResult.OK;
        }

        /// <summary>
        /// Discards changes without calling ApplyChanges. The designer also gives this button
        /// DialogResult.Cancel.
        /// </summary>
        private void btnCancel_Click(object sender, EventArgs e)
        {
            btnOKCancelClicked = true;
            DialogResult = DialogResult.Cancel;
        }

        /// <summary>
        /// Applies changes but leaves the window open. The ApplyChanges result is not read here, so
        /// the flag is set whatever the outcome.
        /// </summary>
        private void btnApply_Click(object sender, EventArgs e)
        {
            mMainPresenter.ApplyChanges();
            mApplyPressed = true;
        }

        /// <summary>
        /// Main presenter
        /// </summary>
        internal MainPresenter Presenter
        {
            get { return mMainPresenter; }
        }

        private void btnEvents_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
        {

        }

        /// <summary>
        /// Only the schedulers editor gets an explicit commit. The check is against the editor that
        /// is about to lose focus.
        /// </summary>
        private void CommitPendingEditings()
        {
            if (mActiveEditor == schedulersEditor) mSchedulersPresenter.CommitEdit();
        }

        private void mnuStat_Click(object sender, EventArgs e)
        {
            mMainPresenter.ShowStatistics();
        }

        /// <summary>
        /// The Yes/No prompt appears only when the window closes without OK or Cancel, for example
        /// from the title bar. Answering No cancels the close.
        /// </summary>
        private void MainForm_FormClosing(object sender, FormClosingEventArgs e)
        {
            if (!btnOKCancelClicked)
            {
                DialogResult res = MessageBox.Show("You are about to close the plug-in without saving the changes. " +
                                                  "Do you want to proceed anyway?", "Cancel Box", MessageBoxButtons.YesNo,
                                                  MessageBoxIcon.Warning);
                if (res == DialogResult.No)
                {
                    e.Cancel = true;
                }
            }
        }

        /// <summary>
        /// After loading a template, the Layout navigation button is clicked in code. This sends
        /// selection through HandleContextSelection as if the user had clicked it.
        /// </summary>
        private void btnLoadTemplate_Click(object sender, EventArgs e)
        {
            // load template
            mMainPresenter.LoadTemplate();

            // select the first folder page
            ((ButtonItem)((ButtonItem)contextExplorer.Items["btnFoldersPages"])).RaiseClick();
        }

        private void btnSaveTemplate_Click(object sender, EventArgs e)
        {
            mMainPresenter.SaveTemplate();
        }

        /// <summary>
        /// Starts false, and the private constructor sets it false again. Only the OK and Cancel
        /// handlers set it true.
        /// </summary>
        private bool btnOKCancelClicked = false;

        /// <summary>
        /// The Languages pane is shown and reloaded only when the import dialog returns OK.
        /// </summary>
        private void btnImportLanguages_Click(object sender, EventArgs e)
        {
            DialogResult res = mMainPresenter.ImportLanguages();
            if (res == DialogResult.OK)
            {
                ((ButtonItem)((ButtonItem)contextExplorer.Items["btnLanguages"])).RaiseClick();
                mLanguagesPresenter.Reload();
            }
        }

        /// <summary>
        /// The Languages pane is shown and its presenter reloaded before ExportLanguages runs.
        /// </summary>
        private void btnExportLanguages_Click(object sender, EventArgs e)
        {
            ((ButtonItem)((ButtonItem)contextExplorer.Items["btnLanguages"])).RaiseClick();
            mLanguagesPresenter.Reload();
            mMainPresenter.ExportLanguages();
        }
        #endregion


        #region Private Methods

        /// <summary>
        /// Designer-created controls. The ten editors all sit in splitContainer1.Panel2, docked to
        /// fill, so only the one in front is seen.
        /// </summary>
        private DevComponents.DotNetBar.PanelEx panelEx1;
        private System.Windows.Forms.SplitContainer splitContainer1;
        private DevComponents.DotNetBar.NavigationPane contextExplorer;
        private DevComponents.DotNetBar.NavigationPanePanel folderPane;
        private DevComponents.DotNetBar.TabControl foldersConditionContainer;
        private DevComponents.DotNetBar.TabControlPanel tabControlPanel1;
        private JALBERIO.FX.Displays.UI.Controls.FoldersExplorer folderExplorer;
        private DevComponents.DotNetBar.TabItem tabFolders;
        private DevComponents.DotNetBar.TabControlPanel tabControlPanel2;
        private JALBERIO.FX.Displays.UI.Controls.EnablingConditionsExplorer enablingConditionsExplorer;
        private DevComponents.DotNetBar.TabItem tabConditions;
        private DevComponents.DotNetBar.ButtonItem btnFoldersPages;
        private DevComponents.DotNetBar.NavigationPanePanel ledPane;
        private JALBERIO.FX.Displays.UI.Controls.ApplicationLedExplorer ledsExplorer;
        private DevComponents.DotNetBar.ButtonItem btnLeds;
        private DevComponents.DotNetBar.NavigationPanePanel accountsPane;
        private JALBERIO.FX.Displays.UI.Controls.AccountsExplorer accountsExplorer;
        private DevComponents.DotNetBar.ButtonItem btnAccounts;
        private DevComponents.DotNetBar.NavigationPanePanel eventsPane;
        private JALBERIO.FX.Displays.UI.Controls.SpecialFeaturesExplorer specialFeaturesExplorer1;
        private DevComponents.DotNetBar.ButtonItem btnEvents;
        private DevComponents.DotNetBar.NavigationPanePanel schedulersPane;
        private JALBERIO.FX.Displays.UI.Controls.SpecialFeaturesExplorer specialFeaturesExplorer2;
        private DevComponents.DotNetBar.ButtonItem btnSchedulers;
        private DevComponents.DotNetBar.NavigationPanePanel buttonsPane;
        private JALBERIO.FX.Displays.UI.Controls.ApplicationButtonsExplorer buttonsExplorer;
        private DevComponents.DotNetBar.ButtonItem btnButtons;
        private DevComponents.DotNetBar.NavigationPanePanel trendsPane;
        private JALBERIO.FX.Displays.UI.Controls.SpecialFeaturesExplorer specialFeaturesExplorer3;
        private DevComponents.DotNetBar.ButtonItem btnTrends;
        private DevComponents.DotNetBar.NavigationPanePanel languagesPane;
        private JALBERIO.FX.Displays.UI.Controls.LanguagesExplorer languagesExplorer;
        private DevComponents.DotNetBar.ButtonItem btnLanguages;
        private JALBERIO.FX.Displays.UI.Controls.FolderEditor folderEditor;
        private JALBERIO.FX.Displays.UI.Controls.EnablingConditionEditor enablingConditionEditor;
        private JALBERIO.FX.Displays.UI.Controls.AccountEditor accountEditor;
        private JALBERIO.FX.Displays.UI.Controls.ApplicationLedEditor ledEditor;
        private JALBERIO.FX.Displays.UI.Controls.ApplicationButtonEditor buttonEditor;
        private JALBERIO.FX.Displays.UI.Controls.PageEditor pageEditor;
        private JALBERIO.FX.Displays.UI.Controls.EventsEditor eventsEditor;
        private JALBERIO.FX.Displays.UI.Controls.SchedulersEditor schedulersEditor;
        private JALBERIO.FX.Displays.UI.Controls.TrendsEditor trendsEditor;
        private JALBERIO.FX.Displays.UI.Controls.LanguagesEditor languagesEditor;
        private DevComponents.DotNetBar.Bar Menubar;
        private DevComponents.DotNetBar.ButtonItem mnuFile;
        private System.Windows.Forms.PictureBox pictureBox2;
        private System.Windows.Forms.PictureBox pictureBox3;
        private System.Windows.Forms.PictureBox pictureBox1;
        private DevComponents.DotNetBar.PanelEx panelEx2;
        /// <summary>
        /// The bottom-row buttons are public, while the other controls are private.
        /// </summary>
        public System.Windows.Forms.Button btnApply;
        public System.Windows.Forms.Button btnCancel;
        public System.Windows.Forms.Button btnOk;
        private DevComponents.DotNetBar.ButtonItem mnuTools;
        private DevComponents.DotNetBar.ButtonItem mnuStat;
        private DevComponents.DotNetBar.ButtonItem mnuTemplates;
        private DevComponents.DotNetBar.ButtonItem btnLoadTemplate;
        private DevComponents.DotNetBar.ButtonItem btnSaveTemplate;
        private DevComponents.DotNetBar.ButtonItem mnuLanguages;
        private DevComponents.DotNetBar.ButtonItem btnImportLanguages;
        private DevComponents.DotNetBar.ButtonItem btnExportLanguages;

        /// <summary>
        /// Disposes the components container, which owns the two tab items created with it, and
        /// then the base form.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Builds the whole layout. A picture strip and menu bar sit at the top. splitContainer1
        /// holds the navigation pane, with eight panes each tied by ParentItem to a button in the
        /// navBar option group, and the editors fill the other side. The OK, Cancel and Apply row
        /// sits at the bottom. All click, tab-change and FormClosing handlers are hooked up here.
        /// </summary>
        void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(MainForm));
            this.panelEx1 = new DevComponents.DotNetBar.PanelEx();
            this.splitContainer1 = new System.Windows.Forms.SplitContainer();
            this.contextExplorer = new DevComponents.DotNetBar.NavigationPane();
            this.folderPane = new DevComponents.DotNetBar.NavigationPanePanel();
            this.foldersConditionContainer = new DevComponents.DotNetBar.TabControl();
            this.tabControlPanel1 = new DevComponents.DotNetBar.TabControlPanel();
            this.folderExplorer = new JALBERIO.FX.Displays.UI.Controls.FoldersExplorer();
            this.tabFolders = new DevComponents.DotNetBar.TabItem(this.components);
            this.tabControlPanel2 = new DevComponents.DotNetBar.TabControlPanel();
            this.enablingConditionsExplorer = new JALBERIO.FX.Displays.UI.Controls.EnablingConditionsExplorer();
            this.tabConditions = new DevComponents.DotNetBar.TabItem(this.components);
            this.btnFoldersPages = new DevComponents.DotNetBar.ButtonItem();
            this.schedulersPane = new DevComponents.DotNetBar.NavigationPanePanel();
            this.specialFeaturesExplorer2 = new JALBERIO.FX.Displays.UI.Controls.SpecialFeaturesExplorer();
            this.btnSchedulers = new DevComponents.DotNetBar.ButtonItem();
            this.buttonsPane = new DevComponents.DotNetBar.NavigationPanePanel();
            this.buttonsExplorer = new JALBERIO.FX.Displays.UI.Controls.ApplicationButtonsExplorer();
            this.btnButtons = new DevComponents.DotNetBar.ButtonItem();
            this.accountsPane = new DevComponents.DotNetBar.NavigationPanePanel();
            this.accountsExplorer = new JALBERIO.FX.Displays.UI.Controls.AccountsExplorer();
            this.btnAccounts = new DevComponents.DotNetBar.ButtonItem();
            this.trendsPane = new DevComponents.DotNetBar.NavigationPanePanel();
            this.specialFeaturesExplorer3 = new JALBERIO.FX.Displays.UI.Controls.SpecialFeaturesExplorer();
            this.btnTrends = new DevComponents.DotNetBar.ButtonItem();
            this.eventsPane = new DevComponents.DotNetBar.NavigationPanePanel();
            this.specialFeaturesExplorer1 = new JALBERIO.FX.Displays.UI.Controls.SpecialFeaturesExplorer();
            this.btnEvents = new DevComponents.DotNetBar.ButtonItem();
            this.ledPane = new DevComponents.DotNetBar.NavigationPanePanel();
            this.ledsExplorer = new JALBERIO.FX.Displays.UI.Controls.ApplicationLedExplorer();
            this.btnLeds = new DevComponents.DotNetBar.ButtonItem();
            this.languagesPane = new DevComponents.DotNetBar.NavigationPanePanel();
            this.languagesExplorer = new JALBERIO.FX.Displays.UI.Controls.LanguagesExplorer();
            this.btnLanguages = new DevComponents.DotNetBar.ButtonItem();
            this.folderEditor = new JALBERIO.FX.Displays.UI.Controls.FolderEditor();
            this.enablingConditionEditor = new JALBERIO.FX.Displays.UI.Controls.EnablingConditionEditor();
            this.accountEditor = new JALBERIO.FX.Displays.UI.Controls.AccountEditor();
            this.ledEditor = new JALBERIO.FX.Displays.UI.Controls.ApplicationLedEditor();
            this.buttonEditor = new JALBERIO.FX.Displays.UI.Controls.ApplicationButtonEditor();
            this.pageEditor = new JALBERIO.FX.Displays.UI.Controls.PageEditor();
            this.eventsEditor = new JALBERIO.FX.Displays.UI.Controls.EventsEditor();
            this.schedulersEditor = new JALBERIO.FX.Displays.UI.Controls.SchedulersEditor();
            this.trendsEditor = new JALBERIO.FX.Displays.UI.Controls.TrendsEditor();
            this.languagesEditor = new JALBERIO.FX.Displays.UI.Controls.LanguagesEditor();
            this.Menubar = new DevComponents.DotNetBar.Bar();
            this.mnuFile = new DevComponents.DotNetBar.ButtonItem();
            this.mnuTools = new DevComponents.DotNetBar.ButtonItem();
            this.mnuStat = new DevComponents.DotNetBar.ButtonItem();
            this.panelEx2 = new DevComponents.DotNetBar.PanelEx();
            this.btnApply = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.btnOk = new System.Windows.Forms.Button();
            this.pictureBox2 = new System.Windows.Forms.PictureBox();
            this.pictureBox3 = new System.Windows.Forms.PictureBox();
            this.pictureBox1 = new System.Windows.Forms.PictureBox();
            this.mnuTemplates = new DevComponents.DotNetBar.ButtonItem();
            this.btnLoadTemplate = new DevComponents.DotNetBar.ButtonItem();
            this.btnSaveTemplate = new DevComponents.DotNetBar.ButtonItem();
            this.mnuLanguages = new DevComponents.DotNetBar.ButtonItem();
            this.btnImportLanguages = new DevComponents.DotNetBar.ButtonItem();
            this.btnExportLanguages = new DevComponents.DotNetBar.ButtonItem();
            this.panelEx1.SuspendLayout();
            this.splitContainer1.Panel1.SuspendLayout();
            this.splitContainer1.Panel2.SuspendLayout();
            this.splitContainer1.SuspendLayout();
            this.contextExplorer.SuspendLayout();
            this.folderPane.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.foldersConditionContainer)).BeginInit();
            this.foldersConditionContainer.SuspendLayout();
            this.tabControlPanel1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.folderExplorer)).BeginInit();
            this.tabControlPanel2.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.enablingConditionsExplorer)).BeginInit();
            this.schedulersPane.SuspendLayout();
            this.buttonsPane.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.buttonsExplorer)).BeginInit();
            this.accountsPane.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.accountsExplorer)).BeginInit();
            this.trendsPane.SuspendLayout();
            this.eventsPane.SuspendLayout();
            this.ledPane.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.ledsExplorer)).BeginInit();
            this.languagesPane.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.languagesExplorer)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.folderEditor)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.enablingConditionEditor)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.accountEditor)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ledEditor)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.buttonEditor)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pageEditor)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.eventsEditor)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.schedulersEditor)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.trendsEditor)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.languagesEditor)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.Menubar)).BeginInit();
            this.panelEx2.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox2)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox3)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).BeginInit();
            this.SuspendLayout();
            // 
            // panelEx1
            // 
            this.panelEx1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.panelEx1.CanvasColor = System.Drawing.SystemColors.Control;
            this.panelEx1.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
            this.panelEx1.Controls.Add(this.splitContainer1);
            this.panelEx1.Location = new System.Drawing.Point(0, 95);
            this.panelEx1.Name = "panelEx1";
            this.panelEx1.Size = new System.Drawing.Size(932, 535);
            this.panelEx1.Style.Alignment = System.Drawing.StringAlignment.Center;
            this.panelEx1.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground;
            this.panelEx1.Style.BackColor2.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2;
            this.panelEx1.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine;
            this.panelEx1.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
            this.panelEx1.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText;
            this.panelEx1.Style.GradientAngle = 90;
            this.panelEx1.TabIndex = 5;
            this.panelEx1.Text = "panelEx1";
            // 
            // splitContainer1
            // 
            this.splitContainer1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.splitContainer1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.splitContainer1.Location = new System.Drawing.Point(0, 0);
            this.splitContainer1.Name = "splitContainer1";
            // 
            // splitContainer1.Panel1
            // 
            this.splitContainer1.Panel1.Controls.Add(this.contextExplorer);
            this.splitContainer1.Panel2.Controls.Add(this.folderEditor);
            this.splitContainer1.Panel2.Controls.Add(this.enablingConditionEditor);
            this.splitContainer1.Panel2.Controls.Add(this.accountEditor);
            this.splitContainer1.Panel2.Controls.Add(this.ledEditor);
            this.splitContainer1.Panel2.Controls.Add(this.buttonEditor);
            this.splitContainer1.Panel2.Controls.Add(this.pageEditor);
            this.splitContainer1.Panel2.Controls.Add(this.eventsEditor);
            this.splitContainer1.Panel2.Controls.Add(this.schedulersEditor);
            this.splitContainer1.Panel2.Controls.Add(this.trendsEditor);
            this.splitContainer1.Panel2.Controls.Add(this.languagesEditor);
            this.splitContainer1.Panel2.Padding = new System.Windows.Forms.Padding(5);
            this.splitContainer1.Size = new System.Drawing.Size(932, 535);
            this.splitContainer1.SplitterDistance = 249;
            this.splitContainer1.TabIndex = 2;
            // 
            // contextExplorer
            // 
            this.contextExplorer.AnimationTime = 200;
            this.contextExplorer.AutoScroll = true;
            this.contextExplorer.ConfigureAddRemoveVisible = false;
            this.contextExplorer.ConfigureItemVisible = false;
            this.contextExplorer.ConfigureNavOptionsVisible = false;
            this.contextExplorer.ConfigureShowHideVisible = false;
            this.contextExplorer.Controls.Add(this.folderPane);
            this.contextExplorer.Controls.Add(this.schedulersPane);
            this.contextExplorer.Controls.Add(this.buttonsPane);
            this.contextExplorer.Controls.Add(this.accountsPane);
            this.contextExplorer.Controls.Add(this.trendsPane);
            this.contextExplorer.Controls.Add(this.eventsPane);
            this.contextExplorer.Controls.Add(this.ledPane);
            this.contextExplorer.Controls.Add(this.languagesPane);
            this.contextExplorer.Dock = System.Windows.Forms.DockStyle.Fill;
            this.contextExplorer.ItemPaddingBottom = 0;
            this.contextExplorer.ItemPaddingTop = 0;
            // 
            // 
            // 
            this.contextExplorer.Items.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.btnFoldersPages,
            this.btnButtons,
            this.btnLeds,
            this.btnAccounts,
            this.btnEvents,
            this.btnSchedulers,
            this.btnTrends,
            this.btnLanguages});
            this.contextExplorer.Location = new System.Drawing.Point(0, 0);
            this.contextExplorer.Name = "contextExplorer";
            this.contextExplorer.NavigationBarHeight = 278;
            this.contextExplorer.Size = new System.Drawing.Size(247, 533);
            this.contextExplorer.TabIndex = 2;
            // 
            // 
            // 
            this.contextExplorer.TitlePanel.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2003;
            this.contextExplorer.TitlePanel.Dock = System.Windows.Forms.DockStyle.Top;
            this.contextExplorer.TitlePanel.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.contextExplorer.TitlePanel.Location = new System.Drawing.Point(0, 0);
            this.contextExplorer.TitlePanel.Name = "panelEx1";
            this.contextExplorer.TitlePanel.Size = new System.Drawing.Size(247, 24);
            this.contextExplorer.TitlePanel.Style.BackColor1.Color = System.Drawing.Color.DimGray;
            this.contextExplorer.TitlePanel.Style.BackColor2.Color = System.Drawing.Color.Silver;
            this.contextExplorer.TitlePanel.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine;
            this.contextExplorer.TitlePanel.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
            this.contextExplorer.TitlePanel.Style.Font = new System.Drawing.Font("Tahoma", 14.25F);
            this.contextExplorer.TitlePanel.Style.ForeColor.Color = System.Drawing.Color.White;
            this.contextExplorer.TitlePanel.Style.GradientAngle = 90;
            this.contextExplorer.TitlePanel.Style.MarginLeft = 4;
            this.contextExplorer.TitlePanel.TabIndex = 0;
            this.contextExplorer.TitlePanel.Text = "Layout";
            // 
            // folderPane
            // 
            this.folderPane.Controls.Add(this.foldersConditionContainer);
            this.folderPane.Dock = System.Windows.Forms.DockStyle.Fill;
            this.folderPane.Location = new System.Drawing.Point(0, 24);
            this.folderPane.Name = "folderPane";
            this.folderPane.Padding = new System.Windows.Forms.Padding(1, 1, 1, 0);
            this.folderPane.ParentItem = this.btnFoldersPages;
            this.folderPane.Size = new System.Drawing.Size(247, 231);
            // 
            // 
            // 
            this.folderPane.Style.Alignment = System.Drawing.StringAlignment.Center;
            this.folderPane.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground;
            this.folderPane.Style.BackColor2.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2;
            this.folderPane.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine;
            this.folderPane.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
            this.folderPane.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText;
            this.folderPane.Style.GradientAngle = 90;
            this.folderPane.TabIndex = 2;
            this.folderPane.TabIndexChanged += new System.EventHandler(this.mainBar_TabIndexChanged);
            // 
            // foldersConditionContainer
            // 
            // 
            // 
            // 
            this.foldersConditionContainer.CanReorderTabs = false;
            this.foldersConditionContainer.Controls.Add(this.tabControlPanel1);
            this.foldersConditionContainer.Controls.Add(this.tabControlPanel2);
            this.foldersConditionContainer.Dock = System.Windows.Forms.DockStyle.Fill;
            this.foldersConditionContainer.Location = new System.Drawing.Point(1, 1);
            this.foldersConditionContainer.Name = "foldersConditionContainer";
            this.foldersConditionContainer.SelectedTabFont = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold);
            this.foldersConditionContainer.SelectedTabIndex = 0;
            this.foldersConditionContainer.Size = new System.Drawing.Size(245, 230);
            this.foldersConditionContainer.Style = DevComponents.DotNetBar.eTabStripStyle.Office2007Dock;
            this.foldersConditionContainer.TabIndex = 0;
            this.foldersConditionContainer.TabLayoutType = DevComponents.DotNetBar.eTabLayoutType.FixedWithNavigationBox;
            this.foldersConditionContainer.Tabs.Add(this.tabFolders);
            this.foldersConditionContainer.Tabs.Add(this.tabConditions);
            this.foldersConditionContainer.SelectedTabChanged += new DevComponents.DotNetBar.TabStrip.SelectedTabChangedEventHandler(this.foldersConditionContainer_SelectedTabChanged);
            // 
            // tabControlPanel1
            // 
            this.tabControlPanel1.Controls.Add(this.folderExplorer);
            this.tabControlPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tabControlPanel1.Location = new System.Drawing.Point(0, 25);
            this.tabControlPanel1.Name = "tabControlPanel1";
            this.tabControlPanel1.Padding = new System.Windows.Forms.Padding(1);
            this.tabControlPanel1.Size = new System.Drawing.Size(245, 205);
            // 
            // 
            // 
            this.tabControlPanel1.Style.BackColor1.Color = System.Drawing.Color.FromArgb(((int)(((byte)(142)))), ((int)(((byte)(179)))), ((int)(((byte)(231)))));
            this.tabControlPanel1.Style.BackColor2.Color = System.Drawing.Color.FromArgb(((int)(((byte)(223)))), ((int)(((byte)(237)))), ((int)(((byte)(254)))));
            this.tabControlPanel1.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine;
            this.tabControlPanel1.Style.BorderColor.Color = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(128)))));
            this.tabControlPanel1.Style.BorderSide = ((DevComponents.DotNetBar.eBorderSide)(((DevComponents.DotNetBar.eBorderSide.Left | DevComponents.DotNetBar.eBorderSide.Right) 
            | DevComponents.DotNetBar.eBorderSide.Bottom)));
            this.tabControlPanel1.Style.GradientAngle = 90;
            this.tabControlPanel1.TabIndex = 1;
            this.tabControlPanel1.TabItem = this.tabFolders;
            // 
            // folderExplorer
            // 
            this.folderExplorer.Dock = System.Windows.Forms.DockStyle.Fill;
            this.folderExplorer.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.folderExplorer.Location = new System.Drawing.Point(1, 1);
            this.folderExplorer.Name = "folderExplorer";
            this.folderExplorer.Size = new System.Drawing.Size(243, 203);
            this.folderExplorer.TabIndex = 1;
            // 
            // tabFolders
            // 
            this.tabFolders.AttachedControl = this.tabControlPanel1;
            this.tabFolders.CloseButtonBounds = new System.Drawing.Rectangle(0, 0, 0, 0);
            this.tabFolders.Name = "tabFolders";
            this.tabFolders.Text = "Layout";
            // 
            // tabControlPanel2
            // 
            this.tabControlPanel2.Controls.Add(this.enablingConditionsExplorer);
            this.tabControlPanel2.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tabControlPanel2.Location = new System.Drawing.Point(0, 25);
            this.tabControlPanel2.Name = "tabControlPanel2";
            this.tabControlPanel2.Padding = new System.Windows.Forms.Padding(1);
            this.tabControlPanel2.Size = new System.Drawing.Size(245, 205);
            // 
            // 
            // 
            this.tabControlPanel2.Style.BackColor1.Color = System.Drawing.Color.FromArgb(((int)(((byte)(142)))), ((int)(((byte)(179)))), ((int)(((byte)(231)))));
            this.tabControlPanel2.Style.BackColor2.Color = System.Drawing.Color.FromArgb(((int)(((byte)(223)))), ((int)(((byte)(237)))), ((int)(((byte)(254)))));
            this.tabControlPanel2.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine;
            this.tabControlPanel2.Style.BorderColor.Color = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(128)))));
            this.tabControlPanel2.Style.BorderSide = ((DevComponents.DotNetBar.eBorderSide)(((DevComponents.DotNetBar.eBorderSide.Left | DevComponents.DotNetBar.eBorderSide.Right) 
            | DevComponents.DotNetBar.eBorderSide.Bottom)));
            this.tabControlPanel2.Style.GradientAngle = 90;
            this.tabControlPanel2.TabIndex = 2;
            this.tabControlPanel2.TabItem = this.tabConditions;
            // 
            // enablingConditionsExplorer
            // 
            this.enablingConditionsExplorer.Dock = System.Windows.Forms.DockStyle.Fill;
            this.enablingConditionsExplorer.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.enablingConditionsExplorer.Location = new System.Drawing.Point(1, 1);
            this.enablingConditionsExplorer.Name = "enablingConditionsExplorer";
            this.enablingConditionsExplorer.Size = new System.Drawing.Size(243, 203);
            this.enablingConditionsExplorer.TabIndex = 0;
            // 
            // tabConditions
            // 
            this.tabConditions.AttachedControl = this.tabControlPanel2;
            this.tabConditions.CloseButtonBounds = new System.Drawing.Rectangle(0, 0, 0, 0);
            this.tabConditions.Name = "tabConditions";
            this.tabConditions.Text = "Conditions";
            // 
            // btnFoldersPages
            // 
            this.btnFoldersPages.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText;
            this.btnFoldersPages.Checked = true;
            this.btnFoldersPages.Image = global::JALBERIO.FX.Displays.UI.Properties.Resources.folder;
            this.btnFoldersPages.Name = "btnFoldersPages";
            this.btnFoldersPages.OptionGroup = "navBar";
            this.btnFoldersPages.Text = "Layout";
            this.btnFoldersPages.Click += new System.EventHandler(this.HandleContextSelection);
            // 
            // schedulersPane
            // 
            this.schedulersPane.Controls.Add(this.specialFeaturesExplorer2);
            this.schedulersPane.Dock = System.Windows.Forms.DockStyle.Fill;
            this.schedulersPane.Location = new System.Drawing.Point(0, 0);
            this.schedulersPane.Name = "schedulersPane";
            this.schedulersPane.Padding = new System.Windows.Forms.Padding(1, 1, 1, 0);
            this.schedulersPane.ParentItem = this.btnSchedulers;
            this.schedulersPane.Size = new System.Drawing.Size(247, 255);
            // 
            // 
            // 
            this.schedulersPane.Style.Alignment = System.Drawing.StringAlignment.Center;
            this.schedulersPane.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.BarBackground;
            this.schedulersPane.Style.BackColor2.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.BarBackground2;
            this.schedulersPane.Style.BackgroundImagePosition = DevComponents.DotNetBar.eBackgroundImagePosition.Tile;
            this.schedulersPane.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine;
            this.schedulersPane.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
            this.schedulersPane.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemText;
            this.schedulersPane.Style.GradientAngle = 90;
            this.schedulersPane.TabIndex = 7;
            // 
            // specialFeaturesExplorer2
            // 
            this.specialFeaturesExplorer2.Dock = System.Windows.Forms.DockStyle.Fill;
            this.specialFeaturesExplorer2.ExplorerType = JALBERIO.FX.Displays.UI.Controls.SpecialFeatures.Schedulers;
            this.specialFeaturesExplorer2.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.specialFeaturesExplorer2.Location = new System.Drawing.Point(1, 1);
            this.specialFeaturesExplorer2.Name = "specialFeaturesExplorer2";
            this.specialFeaturesExplorer2.Padding = new System.Windows.Forms.Padding(5);
            this.specialFeaturesExplorer2.Size = new System.Drawing.Size(245, 254);
            this.specialFeaturesExplorer2.TabIndex = 0;
            // 
            // btnSchedulers
            // 
            this.btnSchedulers.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText;
            this.btnSchedulers.Image = global::JALBERIO.FX.Displays.UI.Properties.Resources.calendar;
            this.btnSchedulers.Name = "btnSchedulers";
            this.btnSchedulers.OptionGroup = "navBar";
            this.btnSchedulers.Text = "Schedulers";
            this.btnSchedulers.Click += new System.EventHandler(this.HandleContextSelection);
            // 
            // buttonsPane
            // 
            this.buttonsPane.Controls.Add(this.buttonsExplorer);
            this.buttonsPane.Dock = System.Windows.Forms.DockStyle.Fill;
            this.buttonsPane.Location = new System.Drawing.Point(0, 0);
            this.buttonsPane.Name = "buttonsPane";
            this.buttonsPane.Padding = new System.Windows.Forms.Padding(1, 1, 1, 0);
            this.buttonsPane.ParentItem = this.btnButtons;
            this.buttonsPane.Size = new System.Drawing.Size(247, 255);
            // 
            // 
            // 
            this.buttonsPane.Style.Alignment = System.Drawing.StringAlignment.Center;
            this.buttonsPane.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.BarBackground;
            this.buttonsPane.Style.BackColor2.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.BarBackground2;
            this.buttonsPane.Style.BackgroundImagePosition = DevComponents.DotNetBar.eBackgroundImagePosition.Tile;
            this.buttonsPane.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine;
            this.buttonsPane.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
            this.buttonsPane.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemText;
            this.buttonsPane.Style.GradientAngle = 90;
            this.buttonsPane.TabIndex = 3;
            // 
            // buttonsExplorer
            // 
            this.buttonsExplorer.Dock = System.Windows.Forms.DockStyle.Fill;
            this.buttonsExplorer.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.buttonsExplorer.Location = new System.Drawing.Point(1, 1);
            this.buttonsExplorer.Name = "buttonsExplorer";
            this.buttonsExplorer.Size = new System.Drawing.Size(245, 254);
            this.buttonsExplorer.TabIndex = 0;
            // 
            // btnButtons
            // 
            this.btnButtons.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText;
            this.btnButtons.Image = global::JALBERIO.FX.Displays.UI.Properties.Resources.play;
            this.btnButtons.Name = "btnButtons";
            this.btnButtons.OptionGroup = "navBar";
            this.btnButtons.Text = "Buttons";
            this.btnButtons.Click += new System.EventHandler(this.HandleContextSelection);
            // 
            // accountsPane
            // 
            this.accountsPane.Controls.Add(this.accountsExplorer);
            this.accountsPane.Dock = System.Windows.Forms.DockStyle.Fill;
            this.accountsPane.Location = new System.Drawing.Point(0, 0);
            this.accountsPane.Name = "accountsPane";
            this.accountsPane.Padding = new System.Windows.Forms.Padding(1, 1, 1, 0);
            this.accountsPane.ParentItem = this.btnAccounts;
            this.accountsPane.Size = new System.Drawing.Size(247, 255);
            // 
            // 
            // 
            this.accountsPane.Style.Alignment = System.Drawing.StringAlignment.Center;
            this.accountsPane.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.BarBackground;
            this.accountsPane.Style.BackColor2.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.BarBackground2;
            this.accountsPane.Style.BackgroundImagePosition = DevComponents.DotNetBar.eBackgroundImagePosition.Tile;
            this.accountsPane.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine;
            this.accountsPane.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
            this.accountsPane.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemText;
            this.accountsPane.Style.GradientAngle = 90;
            this.accountsPane.TabIndex = 5;
            // 
            // accountsExplorer
            // 
            this.accountsExplorer.Dock = System.Windows.Forms.DockStyle.Fill;
            this.accountsExplorer.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.accountsExplorer.Location = new System.Drawing.Point(1, 1);
            this.accountsExplorer.Name = "accountsExplorer";
            this.accountsExplorer.Size = new System.Drawing.Size(245, 254);
            this.accountsExplorer.TabIndex = 0;
            // 
            // btnAccounts
            // 
            this.btnAccounts.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText;
            this.btnAccounts.Image = global::JALBERIO.FX.Displays.UI.Properties.Resources.adim;
            this.btnAccounts.Name = "btnAccounts";
            this.btnAccounts.OptionGroup = "navBar";
            this.btnAccounts.Text = "User Accounts";
            this.btnAccounts.Click += new System.EventHandler(this.HandleContextSelection);
            // 
            // trendsPane
            // 
            this.trendsPane.Controls.Add(this.specialFeaturesExplorer3);
            this.trendsPane.Dock = System.Windows.Forms.DockStyle.Fill;
            this.trendsPane.Location = new System.Drawing.Point(0, 0);
            this.trendsPane.Name = "trendsPane";
            this.trendsPane.Padding = new System.Windows.Forms.Padding(1, 1, 1, 0);
            this.trendsPane.ParentItem = this.btnTrends;
            this.trendsPane.Size = new System.Drawing.Size(247, 255);
            // 
            // 
            // 
            this.trendsPane.Style.Alignment = System.Drawing.StringAlignment.Center;
            this.trendsPane.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.BarBackground;
            this.trendsPane.Style.BackColor2.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.BarBackground2;
            this.trendsPane.Style.BackgroundImagePosition = DevComponents.DotNetBar.eBackgroundImagePosition.Tile;
            this.trendsPane.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine;
            this.trendsPane.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
            this.trendsPane.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemText;
            this.trendsPane.Style.GradientAngle = 90;
            this.trendsPane.TabIndex = 8;
            // 
            // specialFeaturesExplorer3
            // 
            this.specialFeaturesExplorer3.Dock = System.Windows.Forms.DockStyle.Fill;
            this.specialFeaturesExplorer3.ExplorerType = JALBERIO.FX.Displays.UI.Controls.SpecialFeatures.Trends;
            this.specialFeaturesExplorer3.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.specialFeaturesExplorer3.Location = new System.Drawing.Point(1, 1);
            this.specialFeaturesExplorer3.Name = "specialFeaturesExplorer3";
            this.specialFeaturesExplorer3.Padding = new System.Windows.Forms.Padding(5);
            this.specialFeaturesExplorer3.Size = new System.Drawing.Size(245, 254);
            this.specialFeaturesExplorer3.TabIndex = 0;
            // 
            // btnTrends
            // 
            this.btnTrends.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText;
            this.btnTrends.Image = global::JALBERIO.FX.Displays.UI.Properties.Resources.trends;
            this.btnTrends.Name = "btnTrends";
            this.btnTrends.OptionGroup = "navBar";
            this.btnTrends.Text = "Trends";
            this.btnTrends.Click += new System.EventHandler(this.HandleContextSelection);
            // 
            // eventsPane
            // 
            this.eventsPane.Controls.Add(this.specialFeaturesExplorer1);
            this.eventsPane.Dock = System.Windows.Forms.DockStyle.Fill;
            this.eventsPane.Location = new System.Drawing.Point(0, 0);
            this.eventsPane.Name = "eventsPane";
            this.eventsPane.Padding = new System.Windows.Forms.Padding(1, 1, 1, 0);
            this.eventsPane.ParentItem = this.btnEvents;
            this.eventsPane.Size = new System.Drawing.Size(247, 255);
            // 
            // 
            // 
            this.eventsPane.Style.Alignment = System.Drawing.StringAlignment.Center;
            this.eventsPane.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.BarBackground;
            this.eventsPane.Style.BackColor2.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.BarBackground2;
            this.eventsPane.Style.BackgroundImagePosition = DevComponents.DotNetBar.eBackgroundImagePosition.Tile;
            this.eventsPane.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine;
            this.eventsPane.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
            this.eventsPane.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemText;
            this.eventsPane.Style.GradientAngle = 90;
            this.eventsPane.TabIndex = 6;
            // 
            // specialFeaturesExplorer1
            // 
            this.specialFeaturesExplorer1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.specialFeaturesExplorer1.ExplorerType = JALBERIO.FX.Displays.UI.Controls.SpecialFeatures.Events;
            this.specialFeaturesExplorer1.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.specialFeaturesExplorer1.Location = new System.Drawing.Point(1, 1);
            this.specialFeaturesExplorer1.Name = "specialFeaturesExplorer1";
            this.specialFeaturesExplorer1.Padding = new System.Windows.Forms.Padding(5);
            this.specialFeaturesExplorer1.Size = new System.Drawing.Size(245, 254);
            this.specialFeaturesExplorer1.TabIndex = 0;
            // 
            // btnEvents
            // 
            this.btnEvents.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText;
            this.btnEvents.Image = global::JALBERIO.FX.Displays.UI.Properties.Resources.file_temp;
            this.btnEvents.Name = "btnEvents";
            this.btnEvents.OptionGroup = "navBar";
            this.btnEvents.Text = "Events";
            this.btnEvents.Click += new System.EventHandler(this.HandleContextSelection);
            // 
            // ledPane
            // 
            this.ledPane.Controls.Add(this.ledsExplorer);
            this.ledPane.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ledPane.Location = new System.Drawing.Point(0, 0);
            this.ledPane.Name = "ledPane";
            this.ledPane.Padding = new System.Windows.Forms.Padding(1, 1, 1, 0);
            this.ledPane.ParentItem = this.btnLeds;
            this.ledPane.Size = new System.Drawing.Size(247, 255);
            // 
            // 
            // 
            this.ledPane.Style.Alignment = System.Drawing.StringAlignment.Center;
            this.ledPane.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.BarBackground;
            this.ledPane.Style.BackColor2.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.BarBackground2;
            this.ledPane.Style.BackgroundImagePosition = DevComponents.DotNetBar.eBackgroundImagePosition.Tile;
            this.ledPane.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine;
            this.ledPane.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
            this.ledPane.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemText;
            this.ledPane.Style.GradientAngle = 90;
            this.ledPane.TabIndex = 4;
            // 
            // ledsExplorer
            // 
            this.ledsExplorer.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ledsExplorer.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.ledsExplorer.Location = new System.Drawing.Point(1, 1);
            this.ledsExplorer.Name = "ledsExplorer";
            this.ledsExplorer.Size = new System.Drawing.Size(245, 254);
            this.ledsExplorer.TabIndex = 0;
            // 
            // btnLeds
            // 
            this.btnLeds.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText;
            this.btnLeds.Image = global::JALBERIO.FX.Displays.UI.Properties.Resources.ball_green;
            this.btnLeds.Name = "btnLeds";
            this.btnLeds.OptionGroup = "navBar";
            this.btnLeds.Text = "LEDs";
            this.btnLeds.Click += new System.EventHandler(this.HandleContextSelection);
            // 
            // languagesPane
            // 
            this.languagesPane.Controls.Add(this.languagesExplorer);
            this.languagesPane.Dock = System.Windows.Forms.DockStyle.Fill;
            this.languagesPane.Location = new System.Drawing.Point(0, 0);
            this.languagesPane.Name = "languagesPane";
            this.languagesPane.Padding = new System.Windows.Forms.Padding(1, 1, 1, 0);
            this.languagesPane.ParentItem = this.btnLanguages;
            this.languagesPane.Size = new System.Drawing.Size(247, 255);
            // 
            // 
            // 
            this.languagesPane.Style.Alignment = System.Drawing.StringAlignment.Center;
            this.languagesPane.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.BarBackground;
            this.languagesPane.Style.BackColor2.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.BarBackground2;
            this.languagesPane.Style.BackgroundImagePosition = DevComponents.DotNetBar.eBackgroundImagePosition.Tile;
            this.languagesPane.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine;
            this.languagesPane.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
            this.languagesPane.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemText;
            this.languagesPane.Style.GradientAngle = 90;
            this.languagesPane.TabIndex = 9;
            // 
            // languagesExplorer
            // 
            this.languagesExplorer.Dock = System.Windows.Forms.DockStyle.Fill;
            this.languagesExplorer.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.languagesExplorer.Location = new System.Drawing.Point(1, 1);
            this.languagesExplorer.Name = "languagesExplorer";
            this.languagesExplorer.Size = new System.Drawing.Size(245, 254);
            this.languagesExplorer.TabIndex = 0;
            // 
            // btnLanguages
            // 
            this.btnLanguages.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText;
            this.btnLanguages.Image = global::JALBERIO.FX.Displays.UI.Properties.Resources.earth;
            this.btnLanguages.Name = "btnLanguages";
            this.btnLanguages.OptionGroup = "navBar";
            this.btnLanguages.Text = "Languages";
            this.btnLanguages.Click += new System.EventHandler(this.HandleContextSelection);
            // 
            // folderEditor
            // 
            this.folderEditor.Dock = System.Windows.Forms.DockStyle.Fill;
            this.folderEditor.EnableCondition = null;
            this.folderEditor.Enabled = false;
            this.folderEditor.FolderMenuName = "";
            this.folderEditor.FolderName = "";
            this.folderEditor.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.folderEditor.LinkToMenu = false;
            this.folderEditor.Location = new System.Drawing.Point(5, 5);
            this.folderEditor.MinimumSize = new System.Drawing.Size(217, 380);
            this.folderEditor.Name = "folderEditor";
            this.folderEditor.Size = new System.Drawing.Size(667, 523);
            this.folderEditor.TabIndex = 0;

            // 
            // enablingConditionEditor
            // 
            this.enablingConditionEditor.ConditionName = "";
            this.enablingConditionEditor.Dock = System.Windows.Forms.DockStyle.Fill;
            this.enablingConditionEditor.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.enablingConditionEditor.Location = new System.Drawing.Point(5, 5);
            this.enablingConditionEditor.MaxSelectableItems = 3;
            this.enablingConditionEditor.Name = "enablingConditionEditor";
            this.enablingConditionEditor.Size = new System.Drawing.Size(667, 523);
            this.enablingConditionEditor.SourceName = "";
            this.enablingConditionEditor.TabIndex = 5;
            this.enablingConditionEditor.Visible = false;
            // 
            // accountEditor
            // 
            this.accountEditor.AccountLevelEnabled = true;
            this.accountEditor.AccountName = "";
            this.accountEditor.Dock = System.Windows.Forms.DockStyle.Fill;
            this.accountEditor.Enabled = false;
            this.accountEditor.Location = new System.Drawing.Point(5, 5);
            this.accountEditor.Name = "accountEditor";
            this.accountEditor.Password = "";
            this.accountEditor.Size = new System.Drawing.Size(667, 523);
            this.accountEditor.TabIndex = 4;
            this.accountEditor.UserName = "";
            // 
            // ledEditor
            // 
            this.ledEditor.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ledEditor.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.ledEditor.Location = new System.Drawing.Point(5, 5);
            this.ledEditor.Name = "ledEditor";
            this.ledEditor.Size = new System.Drawing.Size(667, 523);
            this.ledEditor.TabIndex = 3;
            // 
            // buttonEditor
            // 
            this.buttonEditor.AutoRepeat = false;
            this.buttonEditor.AutoValidate = System.Windows.Forms.AutoValidate.EnablePreventFocusChange;
            this.buttonEditor.Dock = System.Windows.Forms.DockStyle.Fill;
            this.buttonEditor.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.buttonEditor.Location = new System.Drawing.Point(5, 5);
            this.buttonEditor.MinimumSize = new System.Drawing.Size(500, 505);
            this.buttonEditor.Name = "buttonEditor";
            this.buttonEditor.Size = new System.Drawing.Size(667, 523);
            this.buttonEditor.TabIndex = 2;
            // 
            // pageEditor
            // 
            this.pageEditor.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pageEditor.EntryState = null;
            this.pageEditor.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.pageEditor.Location = new System.Drawing.Point(5, 5);
            this.pageEditor.Name = "pageEditor";
            this.pageEditor.PageName = "";
            this.pageEditor.Size = new System.Drawing.Size(667, 523);
            this.pageEditor.TabIndex = 1;
            this.pageEditor.Timeout = null;
            // 
            // eventsEditor
            // 
            this.eventsEditor.Dock = System.Windows.Forms.DockStyle.Fill;
            this.eventsEditor.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.eventsEditor.Location = new System.Drawing.Point(5, 5);
            this.eventsEditor.MinimumSize = new System.Drawing.Size(327, 450);
            this.eventsEditor.Name = "eventsEditor";
            this.eventsEditor.Padding = new System.Windows.Forms.Padding(5);
            this.eventsEditor.Size = new System.Drawing.Size(667, 523);
            this.eventsEditor.TabIndex = 6;
            // 
            // schedulersEditor
            // 
            this.schedulersEditor.Dock = System.Windows.Forms.DockStyle.Fill;
            this.schedulersEditor.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.schedulersEditor.Location = new System.Drawing.Point(5, 5);
            this.schedulersEditor.Name = "schedulersEditor";
            this.schedulersEditor.Padding = new System.Windows.Forms.Padding(3, 0, 3, 0);
            this.schedulersEditor.Size = new System.Drawing.Size(667, 523);
            this.schedulersEditor.TabIndex = 7;
            // 
            // trendsEditor
            // 
            this.trendsEditor.Dock = System.Windows.Forms.DockStyle.Fill;
            this.trendsEditor.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.trendsEditor.Location = new System.Drawing.Point(5, 5);
            this.trendsEditor.Name = "trendsEditor";
            this.trendsEditor.Size = new System.Drawing.Size(667, 523);
            this.trendsEditor.TabIndex = 8;
            // 
            // languagesEditor
            // 
            this.languagesEditor.Dock = System.Windows.Forms.DockStyle.Fill;
            this.languagesEditor.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.languagesEditor.Location = new System.Drawing.Point(5, 5);
            this.languagesEditor.Name = "languagesEditor";
            this.languagesEditor.Size = new System.Drawing.Size(667, 523);
            this.languagesEditor.TabIndex = 9;
            // 
            // Menubar
            // 
            this.Menubar.AccessibleDescription = "DotNetBar Bar (Menubar)";
            this.Menubar.AccessibleName = "DotNetBar Bar";
            this.Menubar.AccessibleRole = System.Windows.Forms.AccessibleRole.MenuBar;
            this.Menubar.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.Menubar.BackgroundImageAlpha = ((byte)(255));
            this.Menubar.Items.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.mnuFile,
            this.mnuTools});
            this.Menubar.Location = new System.Drawing.Point(0, 71);
            this.Menubar.MenuBar = true;
            this.Menubar.Name = "Menubar";
            this.Menubar.Size = new System.Drawing.Size(927, 24);
            this.Menubar.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
            this.Menubar.TabIndex = 21;
            this.Menubar.TabStop = false;
            this.Menubar.Text = "bar1";
            this.Menubar.ThemeAware = true;
            // 
            // mnuFile
            // 
            this.mnuFile.Name = "mnuFile";
            this.mnuFile.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.mnuTemplates,
            this.mnuLanguages});
            this.mnuFile.Text = "File";
            this.mnuFile.ThemeAware = true;
            // 
            // mnuTools
            // 
            this.mnuTools.Name = "mnuTools";
            this.mnuTools.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.mnuStat});
            this.mnuTools.Text = "Tools";
            this.mnuTools.ThemeAware = true;
            // 
            // mnuStat
            // 
            this.mnuStat.Icon = ((System.Drawing.Icon)(resources.GetObject("mnuStat.Icon")));
            this.mnuStat.Name = "mnuStat";
            this.mnuStat.Text = "Statistic info";
            this.mnuStat.ThemeAware = true;
            this.mnuStat.Click += new System.EventHandler(this.mnuStat_Click);
            // 
            // panelEx2
            // 
            this.panelEx2.CanvasColor = System.Drawing.SystemColors.Control;
            this.panelEx2.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
            this.panelEx2.Controls.Add(this.btnApply);
            this.panelEx2.Controls.Add(this.btnCancel);
            this.panelEx2.Controls.Add(this.btnOk);
            this.panelEx2.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.panelEx2.Location = new System.Drawing.Point(0, 630);
            this.panelEx2.Name = "panelEx2";
            this.panelEx2.Size = new System.Drawing.Size(927, 36);
            this.panelEx2.Style.Alignment = System.Drawing.StringAlignment.Center;
            this.panelEx2.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground;
            this.panelEx2.Style.BackColor2.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2;
            this.panelEx2.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine;
            this.panelEx2.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
            this.panelEx2.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText;
            this.panelEx2.Style.GradientAngle = 90;
            this.panelEx2.TabIndex = 22;
            // 
            // btnApply
            // 
            this.btnApply.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnApply.Location = new System.Drawing.Point(849, 6);
            this.btnApply.Name = "btnApply";
            this.btnApply.Size = new System.Drawing.Size(75, 23);
            this.btnApply.TabIndex = 13;
            this.btnApply.Text = "&Apply";
            this.btnApply.UseVisualStyleBackColor = true;
            this.btnApply.Click += new System.EventHandler(this.btnApply_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Location = new System.Drawing.Point(768, 6);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(75, 23);
            this.btnCancel.TabIndex = 12;
            this.btnCancel.Text = "&Cancel";
            this.btnCancel.UseVisualStyleBackColor = true;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // btnOk
            // 
            this.btnOk.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnOk.Location = new System.Drawing.Point(687, 6);
            this.btnOk.Name = "btnOk";
            this.btnOk.Size = new System.Drawing.Size(75, 23);
            this.btnOk.TabIndex = 11;
            this.btnOk.Text = "&Ok";
            this.btnOk.UseVisualStyleBackColor = true;
            this.btnOk.Click += new System.EventHandler(this.btnOk_Click);
            // 
            // pictureBox2
            // 
            this.pictureBox2.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.pictureBox2.ErrorImage = global::JALBERIO.FX.Displays.UI.Properties.Resources._03_ToolName;
            this.pictureBox2.Image = global::JALBERIO.FX.Displays.UI.Properties.Resources._03_ToolName;
            this.pictureBox2.Location = new System.Drawing.Point(617, 0);
            this.pictureBox2.Name = "pictureBox2";
            this.pictureBox2.Size = new System.Drawing.Size(310, 75);
            this.pictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pictureBox2.TabIndex = 19;
            this.pictureBox2.TabStop = false;
            // 
            // pictureBox3
            // 
            this.pictureBox3.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.pictureBox3.ErrorImage = global::JALBERIO.FX.Displays.UI.Properties.Resources._02_ResizableArea;
            this.pictureBox3.Image = global::JALBERIO.FX.Displays.UI.Properties.Resources._02_ResizableArea;
            this.pictureBox3.Location = new System.Drawing.Point(209, 0);
            this.pictureBox3.MinimumSize = new System.Drawing.Size(30, 75);
            this.pictureBox3.Name = "pictureBox3";
            this.pictureBox3.Size = new System.Drawing.Size(413, 75);
            this.pictureBox3.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pictureBox3.TabIndex = 20;
            this.pictureBox3.TabStop = false;
            // 
            // pictureBox1
            // 
            this.pictureBox1.ErrorImage = global::JALBERIO.FX.Displays.UI.Properties.Resources._01_Logo;
            this.pictureBox1.Image = global::JALBERIO.FX.Displays.UI.Properties.Resources._01_Logo;
            this.pictureBox1.Location = new System.Drawing.Point(0, 0);
            this.pictureBox1.Name = "pictureBox1";
            this.pictureBox1.Size = new System.Drawing.Size(210, 75);
            this.pictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pictureBox1.TabIndex = 18;
            this.pictureBox1.TabStop = false;
            // 
            // mnuTemplates
            // 
            this.mnuTemplates.Name = "mnuTemplates";
            this.mnuTemplates.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.btnLoadTemplate,
            this.btnSaveTemplate});
            this.mnuTemplates.Text = "Templates";
            this.mnuTemplates.ThemeAware = true;
            // 
            // btnLoadTemplate
            // 
            this.btnLoadTemplate.Icon = ((System.Drawing.Icon)(resources.GetObject("btnLoadTemplate.Icon")));
            this.btnLoadTemplate.Name = "btnLoadTemplate";
            this.btnLoadTemplate.Text = "Load...";
            this.btnLoadTemplate.ThemeAware = true;
            this.btnLoadTemplate.Click += new System.EventHandler(this.btnLoadTemplate_Click);
            // 
            // btnSaveTemplate
            // 
            this.btnSaveTemplate.Icon = ((System.Drawing.Icon)(resources.GetObject("btnSaveTemplate.Icon")));
            this.btnSaveTemplate.Name = "btnSaveTemplate";
            this.btnSaveTemplate.Text = "Save As...";
            this.btnSaveTemplate.ThemeAware = true;
            this.btnSaveTemplate.Click += new System.EventHandler(this.btnSaveTemplate_Click);
            // 
            // mnuLanguages
            // 
            this.mnuLanguages.Icon = ((System.Drawing.Icon)(resources.GetObject("mnuLanguages.Icon")));
            this.mnuLanguages.Name = "mnuLanguages";
            this.mnuLanguages.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.btnImportLanguages,
            this.btnExportLanguages});
            this.mnuLanguages.Text = "Languages";
            this.mnuLanguages.ThemeAware = true;
            // 
            // btnImportLanguages
            // 
            this.btnImportLanguages.Icon = ((System.Drawing.Icon)(resources.GetObject("btnImportLanguages.Icon")));
            this.btnImportLanguages.Name = "btnImportLanguages";
            this.btnImportLanguages.Text = "Import...";
            this.btnImportLanguages.ThemeAware = true;
            this.btnImportLanguages.Click += new System.EventHandler(this.btnImportLanguages_Click);
            // 
            // btnExportLanguages
            // 
            this.btnExportLanguages.Icon = ((System.Drawing.Icon)(resources.GetObject("btnExportLanguages.Icon")));
            this.btnExportLanguages.Name = "btnExportLanguages";
            this.btnExportLanguages.Text = "Export As...";
            this.btnExportLanguages.ThemeAware = true;
            this.btnExportLanguages.Click += new System.EventHandler(this.btnExportLanguages_Click);
            // 
            // MainForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(927, 666);
            this.Controls.Add(this.panelEx2);
            this.Controls.Add(this.Menubar);
            this.Controls.Add(this.pictureBox2);
            this.Controls.Add(this.pictureBox3);
            this.Controls.Add(this.pictureBox1);
            this.Controls.Add(this.panelEx1);
            this.DoubleBuffered = true;
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MinimizeBox = false;
            this.MinimumSize = new System.Drawing.Size(935, 700);
            this.Name = "MainForm";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Display plug-in vNext";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.MainForm_FormClosing);
            this.panelEx1.ResumeLayout(false);
            this.splitContainer1.Panel1.ResumeLayout(false);
            this.splitContainer1.Panel2.ResumeLayout(false);
            this.splitContainer1.ResumeLayout(false);
            this.contextExplorer.ResumeLayout(false);
            this.folderPane.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.foldersConditionContainer)).EndInit();
            this.foldersConditionContainer.ResumeLayout(false);
            this.tabControlPanel1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.folderExplorer)).EndInit();
            this.tabControlPanel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.enablingConditionsExplorer)).EndInit();
            this.schedulersPane.ResumeLayout(false);
            this.buttonsPane.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.buttonsExplorer)).EndInit();
            this.accountsPane.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.accountsExplorer)).EndInit();
            this.trendsPane.ResumeLayout(false);
            this.eventsPane.ResumeLayout(false);
            this.ledPane.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.ledsExplorer)).EndInit();
            this.languagesPane.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.languagesExplorer)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.folderEditor)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.enablingConditionEditor)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.accountEditor)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ledEditor)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.buttonEditor)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pageEditor)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.eventsEditor)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.schedulersEditor)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.trendsEditor)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.languagesEditor)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.Menubar)).EndInit();
            this.panelEx2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox2)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox3)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).EndInit();
            this.ResumeLayout(false);

        }
        #endregion
    }
}
