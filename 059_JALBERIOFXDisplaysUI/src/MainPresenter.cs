using System;
using System.Collections.Generic;
using System.Linq;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Templates;
using System.ComponentModel;
using System.Collections.ObjectModel;
using JALBERIO.UI.Controls;
using JALBERIO.UI.Forms;
using System.Windows.Forms;
using JALBERIO.Common.Displays.Languages;
using System.IO;

namespace JALBERIO.FX.Displays.UI
{
    internal class MainPresenter : PresenterBase
    {
        #region Internal/Private Fields
        private IMainView mView;
        private IDisplayApplication mApplication;
        private IDisplayApplication mCachedApplication;
        private Collection<PresenterBase> mPresenters;
        #endregion


        #region Events Declarations

        /// <summary>
        /// Raised before the cached application is refreshed
        /// </summary>
        public event EventHandler SuspendEventHandlers;

        /// <summary>
        /// Raised after the cached application is refreshed
        /// </summary>
        public event EventHandler ResumeEventHandlers;

        #endregion


        #region Constructors

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="mainView">Reference to main view</param>
        /// <param name="application">Reference to display application</param>
        public MainPresenter( IMainView mainView, IDisplayApplication application )
        {
            this.mPresenters = new Collection<PresenterBase>();
            mView = mainView;
            // The clone is taken before any editing, so UpdatedApplication returns the untouched
            // state if the dialog is closed without applying.
            this.mCachedApplication = (IDisplayApplication) application.Clone();
            // Every section edits this live instance; the clone above changes only when
            // ApplyChanges succeeds.
            this.mApplication = application;
            mainView.SelectionChanged += new EventHandler<SelectionChangedEventArgs>( mainView_SelectionChanged );
            // Runs after mApplication is assigned because it reads the display capabilities and
            // collection counts from it.
            InitializeView();  
        }

        #endregion


        #region Private Methods

        /// <summary>
        /// Initialices the view
        /// </summary>
        private void InitializeView()
        {
            // Visibility follows what the display supports, while the Enabled flags below also
            // require at least one existing item, so a supported but empty section is shown
            // disabled.
            mView.UserAccountsVisible       = mApplication.Display.SupportsPasswords;
            mView.EnablingConditionsVisible = mApplication.Display.SupportsEnablingConditions;
            mView.ButtonsVisible = mApplication.Display.HasButtons;
            mView.LedsVisible = mApplication.Display.HasLeds;
            mView.EventsVisible = mApplication.Display.SupportsEvents;
            mView.EventsEnabled = mApplication.ApplicationLogicEvents.Count > 0;
            mView.SchedulersVisible = mApplication.Display.SupportsSchedulers;
            mView.SchedulersEnabled = mApplication.ApplicationSchedulers.Count > 0;
            mView.TrendsVisible = mApplication.Display.SupportsTrends;
            mView.TrendsEnabled = mApplication.ApplicationTrends.Count > 0;
        }

        #endregion


        #region Public Methods

        /// <summary>
        /// Synchronizes the folders tree with new passwords
        /// </summary>
        internal void SyncronizeFolderView( FoldersPagePresenter foldersPagePresenter )
        {
            foldersPagePresenter.RefreshView();
        }

        /// <summary>
        /// Applies changes
        /// </summary>        
        internal bool ApplyChanges()
        {
            // Changes are committed only when no registered presenter reports errors; otherwise
            // the cached clone keeps its previous state.
            bool success = CheckConsistence();

            if ( success )
            {
                // Listeners are told before the clone is replaced, so handlers do not react to the
                // cache while it is being swapped.
                if ( this.SuspendEventHandlers != null )
                {
                    this.SuspendEventHandlers( this, EventArgs.Empty );
                }

                // A fresh clone is taken, so later edits made before cancelling do not reach
                // UpdatedApplication.
                this.mCachedApplication = ( IDisplayApplication ) this.mApplication.Clone();

                if ( this.ResumeEventHandlers != null )
                {
                    this.ResumeEventHandlers( this, EventArgs.Empty );
                }
            }
            return success;
        }

        #endregion


        #region Events

        /// <summary>
        /// Called when selectio has changed
        /// </summary>
        /// <param name="sender">Reference to sender</param>
        /// <param name="e">Selection changed event arguments</param>
        private void mainView_SelectionChanged( object sender, SelectionChangedEventArgs e )
        {
            mView.SelectContext( e.AreaType );
        }
        #endregion


        #region Public Properties

        /// <summary>
        /// Gets the associated display application
        /// </summary>
        public IDisplayApplication Application
        {
            get { return mApplication; }
        }

        /// <summary>
        /// The UpdatedApplication is the application to compare performed changes with the old one.
        /// Some cases like the performed changes through the dialog are canceled this property is not
        /// returning the modifications cause a reference to associated DisplayApplicationPlugin is used
        /// for this reason is necessary to create a cached clone of the application.
        /// </summary>
        public IDisplayApplication UpdatedApplication
        {
            get
            {
                return this.mCachedApplication;
            }
        }

        #endregion


        #region Internal Properties
        /// <summary>
        /// Presenters must be added here to take part in the error check and in account-level
        /// updates; the constructor starts with an empty collection.
        /// </summary>
        internal Collection<PresenterBase> PresenterCollection
        {
            get { return mPresenters; }
        }

        #endregion


        #region Internal Methods
        /// <summary>
        /// Update the provided account level information on each displayed account
        /// </summary>
        /// <param name="sender">The sender of the event invocation</param>
        /// <param name="e">Event Arguments (not used in this context)</param>
        internal void UpdateAccountsLevel( object sender, EventArgs e )
        {
            // Every registered presenter receives the account-level update, not only the folders
            // page.
            foreach ( PresenterBase item in PresenterCollection )
            {
                item.UpdateAccountLevels();
            }
        }

        /// <summary>
        /// Update the associated presence on each displayed account
        /// </summary>
        /// <param name="sender">The sender of the event invocation</param>
        /// <param name="e">Event Arguments (not used in this context)</param>
        internal void UpdateAccountsPresence( object sender, EventArgs e )
        {
            FoldersPagePresenter foldersPagePresenter;

            // Only the first FoldersPagePresenter found is updated; the loop stops there.
            foreach ( PresenterBase item in PresenterCollection )
            {
                foldersPagePresenter = item as FoldersPagePresenter;
                if ( foldersPagePresenter != null )
                {
                    foldersPagePresenter.UpdateAccountsPresence();
                    break;
                }
            }
        }

        /// <summary>
        /// Update the associated presence on each displayed scheduler
        /// </summary>
        /// <param name="sender">The sender of the event invocation</param>
        /// <param name="e">Event Arguments (not used in this context)</param>
        internal void UpdateSchedulersPresence( object sender, EventArgs e )
        {
            FoldersPagePresenter foldersPagePresenter;

            // As with accounts, only the first FoldersPagePresenter is updated.
            foreach ( PresenterBase item in PresenterCollection )
            {
                foldersPagePresenter = item as FoldersPagePresenter;
                if ( foldersPagePresenter != null )
                {
                    foldersPagePresenter.UpdateSchedulersPresence();
                    break;
                }
            }
        }

        /// <summary>
        /// Loads a display application template form display
        /// </summary>
        internal void LoadTemplate()
        {
            OpenTemplateDialog view = new OpenTemplateDialog();
            view.SetTemplateProvider( new TemplateProvider( mApplication ) );
            view.Title = "Load display template";

            // Cancelling the dialog leaves the application and view unchanged.
            if ( view.ShowDialog() == DialogResult.OK )
            {
                ITemplate template = view.GetSelectedTemplate();
                ITemplateBuilder builder = mApplication.BuildersPool.GetBuilder<ITemplateBuilder>();
                IDisplayApplicationTemplate dat = builder.BuildTemplate( template.Name, template.Description, template.SourceFile );

                // The template replaces the live application contents, so the section visibility
                // and the editors are refreshed afterwards.
                mApplication.LoadTemplate( dat );
                // Recomputed because the loaded template can change the item counts that decide
                // whether sections are enabled.
                InitializeView();
                mView.ReLoadApplication();
            }
        }

        internal void SaveTemplate()
        {
            SaveFileDialog dialog = new SaveFileDialog();
            dialog.Title = "Save display template";
            dialog.Filter = "Template files (*.display)|*.display";
            dialog.FilterIndex = 1;

            if ( dialog.ShowDialog() == DialogResult.OK )
            {
                //Massage file name and other parameters...
                string fileName = dialog.FileName;
                FileInfo info = new FileInfo( fileName );
                // The template name is the file name without its extension, for example
                // "Lobby.display" becomes "Lobby".
                string name = info.Name.Substring( 0, info.Name.Length - info.Extension.Length );
                // Saved templates always get an empty description.
                string description = String.Empty;                

                ITemplateBuilder builder = mApplication.BuildersPool.GetBuilder<ITemplateBuilder>();
                IDisplayApplicationTemplate dat = builder.BuildTemplate( name, description, fileName );
                mApplication.SaveTemplate( dat );
            }
        }

        /// <summary>
        /// Shows the display statistics for the selected device.
        /// </summary>
        internal void ShowStatistics()
        {
            StatisticsForm statisticsForm = new StatisticsForm( mApplication);
            statisticsForm.SetContents();
            statisticsForm.ShowDialog();
        }
        
        /// <summary>
        /// Import Languages from an external xml format file
        /// </summary>
        /// <returns>Dialog's action done</returns>
        internal DialogResult ImportLanguages()
        {
            OpenFileDialog dialog = new OpenFileDialog();
            dialog.Title = "Import Languages";
            dialog.Filter = "Languages file Report (*.XML)|*.xml";
            
            DialogResult result = dialog.ShowDialog();
            // Any failure while reading the file is shown as a message, and OK is still returned
            // to the caller.
            if ( result == DialogResult.OK )
            {
                try
                {
                    IApplicationLanguagesReportBuilder builder = mApplication.BuildersPool.GetBuilder<IApplicationLanguagesReportBuilder>();
                    builder.LoadLanguagesReport( mApplication, dialog.FileName );

                    MessageBox.Show( "Languages Report correctly imported", "Info", MessageBoxButtons.OK, MessageBoxIcon.Information );
                }
                catch ( Exception ex )
                {
                    MessageBox.Show( ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error );
                }
            }
            // The dialog result is returned whether or not the import succeeded.
            return result;
        }


        /// <summary>
        /// Export Languages to a xml format file
        /// </summary>
        /// <returns>Dialog's action done</returns>
        internal DialogResult ExportLanguages()
        {
            SaveFileDialog dialog = new SaveFileDialog();
            dialog.Title = "Export Languages";
            dialog.Filter = "Languages file Report (*.XML)|*.xml";
            dialog.FilterIndex = 1;
            
            DialogResult result = dialog.ShowDialog();
            // As with import, failures are only reported in a message box and OK is still
            // returned.
            if ( result == DialogResult.OK )
            {
                try
                {
                    IApplicationLanguagesReportBuilder builder = mApplication.BuildersPool.GetBuilder<IApplicationLanguagesReportBuilder>();
                    builder.SaveLanguagesReport( mApplication, dialog.FileName );

                    MessageBox.Show( "Languages Report correctly exported", "Info", MessageBoxButtons.OK, MessageBoxIcon.Information );
                }
                catch ( Exception ex )
                {
                    MessageBox.Show( ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error );
                }
            }
            return result;
        }

        #endregion


        #region Private Methods

        /// <summary>
        /// Check consistence of the entire application until this moment
        /// </summary>
        private bool CheckConsistence()
        {
            List<String> source = new List<string>();

            // Each presenter with errors adds its section name once, in collection order, to the
            // summary shown to the user.
            foreach ( PresenterBase item in PresenterCollection )
            {
                if ( item.HasErrors )
                {
                    source.Add( item.Name );
                }
            }

            bool withErrors = source.Count > 0;
            if ( withErrors )
            {
                ErrorsSummaryDialog dialog = new ErrorsSummaryDialog( source );
                dialog.ShowDialog();
            }

            // True means every section passed and the changes may be applied.
            return !withErrors;
        }

        #endregion
    }
}
