using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.ComponentModel;
using JALBERIO.Common.Collections;
using JALBERIO.Common.Displays.Accounts;
using JALBERIO.Common.Displays.Buttons;
using JALBERIO.Common.Displays;

namespace JALBERIO.FX.Displays.UI.Controls
{
    /// <summary>
    /// editor of an application button...
    /// </summary>
    public partial class ApplicationButtonEditor : UserControl, IApplicationButtonEditor, IEditor, ISupportInitialize, IContentReplace
    {
        /// <summary>
        /// Builder passed on to both task editors in SetContents; it must be set before SetContents
        /// runs them.
        /// </summary>
        private IApplicationButtonBuilder               mApplicationButtonBuilder;
        private IDisplayApplication                     mApplication;
        private ContentPresenter                        mContentPresenter;
        /// <summary>
        /// While true, TasksChanged, StatusChanged and AssociatedButtonsChanged are suppressed; set
        /// by BeginInit and cleared by EndInit.
        /// </summary>
        private bool                                    mInitMode = false;

        private event EventHandler                      mOnStatusChanged;
        private event EventHandler                      mOnTasksChanged;
        private event EventHandler                      mOnAssociatedButtonsChanged;
        private event EventHandler                      mOnSelectedTaskChanged;
        /// <summary>
        /// Last task reported by either task editor; stays null until one of them raises
        /// SelectedTaskChanged.
        /// </summary>
        private IApplicationTask                        mSelectedTask = null;
        /// <summary>
        /// constructor...
        /// </summary>
        public ApplicationButtonEditor()
        {
            InitializeComponent();
        }

        #region EVENT DELEGATION
        /// <summary>
        /// status changed...
        /// </summary>
        public event EventHandler StatusChanged
        {
            add { mOnStatusChanged += value; }
            remove { mOnStatusChanged -= value; }
        }
        /// <summary>
        /// tasks changed
        /// </summary>
        public event EventHandler TasksChanged
        {
            add { mOnTasksChanged += value; }
            remove { mOnTasksChanged -= value; }
        }
        /// <summary>
        /// associated button changed
        /// </summary>
        public event EventHandler AssociatedButtonsChanged
        {
            add { mOnAssociatedButtonsChanged += value; }
            remove { mOnAssociatedButtonsChanged -= value; }
        }
        /// <summary>
        /// notify that selected task has changed
        /// </summary>
        public event EventHandler SelectedTaskChanged
        {
            add { mOnSelectedTaskChanged += value; }
            remove { mOnSelectedTaskChanged -= value; }
        }
        #endregion
        /// <summary>
        /// set the application the button will belong to...
        /// </summary>
        /// <param name="application"></param>
        /// <param name="applicationButtonBuilder"></param>
        public void SetContents(IDisplayApplication application, IApplicationButtonBuilder applicationButtonBuilder)
        {
            // internal refs...
            mApplicationButtonBuilder = applicationButtonBuilder;
            mApplication = application;
            // assign account levels...
            cboAccountLevel.DisplayMember = "Name";
            // FillAccountLevels reads mApplication, so the application must be stored first or the
            // loop dereferences null.
            FillAccountLevels(); 
            
            // Throws if application is null, since Display is read without a check.
            IButtonsInfo           info = application.Display.ButtonsInfo;
            // behaviours
            buttonsSelector.ButtonSelectionChanged += new EventHandler(buttonsSelector_ButtonSelectionChanged);
            buttonsSelector.SelectionError         += new EventHandler<ButtonSelectorEventArgs>(buttonsSelector_SelectionError);
            //-on press
            buttonsSelector.SetContent(application);
            // Durations run from the lower to the upper validation time in steps of the delta; for
            // lower 100, upper 500 and delta 100 the list is 100, 200, 300, 400, 500. A zero or
            // negative delta never ends the loop.
            List<Int32> durations = new List<Int32>();
            for (int duration = info.LowerValidationTime; duration <= info.UpperValidationTime; duration += info.ValidationTimeDelta)
            {
                durations.Add(duration);
            }
            taskOnPress.Initialize(application, info.SupportedTasks, durations, info.MaxTaskOnPress, mApplicationButtonBuilder);
            // A display that allows no press tasks gets a disabled group rather than a hidden one.
            grpOnPress.Enabled = (info.MaxTaskOnPress > 0);                
            taskOnPress.StatusChanged += new EventHandler(HandlesTasksUpdates);
            taskOnPress.SelectedTaskChanged += new EventHandler(HandleSelectedTaskChanged);
            //--on release
            taskOnRelease.Initialize(application, info.SupportedTasks, durations, info.MaxTaskOnRelease, mApplicationButtonBuilder);
            grpOnRelease.Enabled = (info.MaxTaskOnRelease > 0);
            // Forced off again here, so release tasks never get an editable validation time
            // whatever the designer set.
            taskOnRelease.IsValidationTimeEditable = false;
            taskOnRelease.StatusChanged += new EventHandler(HandlesTasksUpdates);
            taskOnRelease.SelectedTaskChanged += new EventHandler(HandleSelectedTaskChanged);
        }
        /// <summary>
        /// reset contents...
        /// </summary>
        public void ResetContents()
        {
            lblButtonName.Text          = null;
            // Only the selection is cleared; handlers and the task editors' setup from SetContents
            // stay in place.
            buttonsSelector.SelectedButtons = null;
            SetAutoRepeatVisible(false);
            SetAccountLevelVisible(false);
            taskOnPress.SetTasks(null);
            taskOnRelease.SetTasks(null);
        }
        /// <summary>
        /// handles changes on the tasks contained by a engine...
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void HandlesTasksUpdates(Object sender, EventArgs e)
        {
            // evento di notifica cambio tasks...
            if (mOnTasksChanged != null && !mInitMode) mOnTasksChanged(this, EventArgs.Empty);                    
        }
        /// <summary>
        /// validates task associated to the tasks collection...
        /// </summary>
        public void ValidateTasks()
        {                        
            // validazioni delle tasks su press e release...            
            Boolean resultOnPress       = taskOnPress.GetIsValid();
            Boolean resultOnRelease     = taskOnRelease.GetIsValid();
            // A null message clears any error previously shown beside the selector.
            String  msgOnSelect         = (buttonsSelector.IsValid) ? null : "Button contents are not valid";
            errProvider.SetError(buttonsSelector, msgOnSelect);
        }
        #region AUTOREPEAT
        /// <summary>
        /// autorepeat ccessor
        /// </summary>
        public Boolean AutoRepeat
        {
            get            { return chkAutorepeat.Checked; }
            set            { chkAutorepeat.Checked = value; }
        }
        /// <summary>
        /// shows autorepeat control..
        /// </summary>
        /// <param name="value"></param>
        public void SetAutoRepeatVisible(Boolean value)
        {
            chkAutorepeat.Visible = value;
        }
        #endregion
        #region ACCOUNT LEVEL
        /// <summary>
        /// enables the combo cotrol for account levels
        /// </summary>
        /// <param name="value"></param>
        public void SetAccountLevelEnabled(Boolean value)
        {
            cboAccountLevel.Enabled = value;
            lblPwdLevel.Enabled = value;
        }
        /// <summary>
        /// shows the combo cotrol for account levels
        /// </summary>
        /// <param name="value"></param>
        public void SetAccountLevelVisible(Boolean value)
        {
            cboAccountLevel.Visible = value;
            lblPwdLevel.Visible = value;
        }
        /// <summary>
        /// account level...
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public ILevel AccountLevel
        {
            get 
            {
                // Returns null when nothing is selected or the selected item is not an ILevel.
                ILevel retVal = cboAccountLevel.SelectedItem as ILevel;
                return retVal; 
            }
            // Setting a level that is not among the filled items leaves the selection unchanged,
            // as ComboBox ignores unknown items.
            set { cboAccountLevel.SelectedItem = value; }
        }
        #endregion
        #region TASKS - PRESS / RELEASE
        /// <summary>
        /// tasks on press..
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public GenericSet<IApplicationTask> TaskOnPress
        {
            get            { return taskOnPress.GetTasks(); }
            set            { taskOnPress.SetTasks(value); }
        }
        /// <summary>
        /// tasks on release...
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public GenericSet<IApplicationTask> TaskOnRelease
        {
            get { return taskOnRelease.GetTasks(); }
            set { taskOnRelease.SetTasks(value); }
        }
        #endregion
        #region ASSOCIATED BUTTONS
        /// <summary>
        /// gets / sets the associatd buttons..
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public GenericSet<IButton> AssociatedButtons
        {
            get { return buttonsSelector.SelectedButtons; }
            set { buttonsSelector.SelectedButtons = value; }
        }
        /// <summary>
        /// flag window for entity select...
        /// </summary>
        /// <param name="value"></param>
        public void SetButtonsChoiceEnabled(Boolean value)
        {
            lblButtons.Visible          = value;
            buttonsSelector.IsEditable     = value;
            buttonsSelector.Visible        = value;
        }        
        #endregion

        /// <summary>
        /// sets the name of the button..
        /// </summary>
        /// <param name="name"></param>
        public void SetButtonName(string name)
        {
            lblButtonName.Text               = name;
        }

        /// <summary>
        /// si risincronizzano i livelli di password disponibili...
        /// </summary>
        public void SyncronizeAccountLevels()
        {
            // Clears and refills the list, which also drops the current selection; callers must
            // set AccountLevel again afterwards.
            FillAccountLevels();
        }
        /// <summary>
        /// set/gets for flag that indicates if errors occurred...
        /// </summary>
        public bool HasErrors
        {
            get
            {
                // All three checks always run; the result is true when any one of them reports
                // invalid.
                Boolean resultOnPress       = taskOnPress.GetIsValid();
                Boolean resultOnRelease     = taskOnRelease.GetIsValid();
                Boolean resultOnSelect      = buttonsSelector.IsValid;
                return !(resultOnPress && resultOnRelease && resultOnSelect);
            }
        }
        /// <summary>
        /// seleziona l'oggetto passato come parametro
        /// </summary>
        /// <param name="task"></param>
        public void SelectTask(IApplicationTask task)
        {
            // Press tasks are tried first; the release editor is tried only when the press editor
            // does not report a match.
            if (!taskOnPress.SelectTask(task))
                taskOnRelease.SelectTask(task);                
        }
        /// <summary>
        /// gets the application task currently selected
        /// </summary>
        public IApplicationTask SelectedTask
        {
            get { return mSelectedTask; }
        }
        /// <summary>
        /// set a new application button object associated to this editor
        /// </summary>
        /// <param name="button"></param>
        public void SetApplicationButton(IApplicationButton button)
        {
            buttonsSelector.SetApplicationButton(button);
            // Needs SetContents to have run first, since mApplication is read here.
            picButton.Image             = IconFactory.GetButtonIcon(mApplication.Display, button);
        }
        /// <summary>
        /// shows banner...
        /// </summary>
        public void ShowBanner()
        {
            // Each call creates a new presenter; an earlier one not hidden is no longer referenced
            // and is never hidden by HideBanner.
            mContentPresenter = new ContentPresenter(this);
            mContentPresenter.Show();
        }
        /// <summary>
        /// hides banner...
        /// </summary>
        public void HideBanner()
        {
            if (mContentPresenter != null)
            {
                mContentPresenter.Hide();
                mContentPresenter = null;
            }
        }
        #region EVENT HANDLERS
        private void HandleStatusChanged(Object sender, EventArgs e)
        {
            // riporta l'evento...
            RaiseStatusChanged();
        }        
        private void buttonsSelector_ButtonSelectionChanged(object sender, EventArgs e)
        {
            Boolean result = buttonsSelector.IsValid;
            // Fires only for a valid selection and outside init mode; invalid selections are
            // reported through SelectionError instead.
            if (mOnAssociatedButtonsChanged != null && !mInitMode && result) 
                mOnAssociatedButtonsChanged(this, EventArgs.Empty);
        }
        private void buttonsSelector_SelectionError(Object sender, ButtonSelectorEventArgs e)
        {
            errProvider.SetError(buttonsSelector, e.Message);
        }
        
        /// <summary>
        /// done on init....
        /// </summary>
        public void BeginInit()
        {
            mInitMode = true;
            // Init mode is forwarded so the selector can also hold back its own notifications
            // until EndInit.
            buttonsSelector.BeginInit();
        }
        /// <summary>
        /// done on begin init..
        /// </summary>
        public void EndInit()
        {
            mInitMode = false;
            buttonsSelector.EndInit();            
        }
        #endregion
        #region AUXILIARY ROUTINES
        /// <summary>
        /// notifica lo status changed...
        /// </summary>
        private void RaiseStatusChanged()
        {
            if (mOnStatusChanged != null && !mInitMode) mOnStatusChanged(this, EventArgs.Empty);
        }
        /// <summary>
        /// riempie la combo dei livelli disponibili...
        /// </summary>
        private void FillAccountLevels()
        {
            cboAccountLevel.Items.Clear();
            // Throws if called before SetContents has stored the application.
            foreach (ILevel account in mApplication.AvailablePasswordLevels)
            {
                cboAccountLevel.Items.Add(account);
            }
        }
        private void HandleSelectedTaskChanged(Object sender, EventArgs e)
        {
            // Any sender other than the press editor is treated as the release editor.
            if (sender == taskOnPress)
                mSelectedTask = taskOnPress.SelectedTask;
            else
                mSelectedTask = taskOnRelease.SelectedTask;
            // Unlike the other events, this one is raised even in init mode.
            if (mOnSelectedTaskChanged != null) mOnSelectedTaskChanged(this, EventArgs.Empty);
        }
        #endregion
        #region IEditor
        /// <summary>
        /// Explicit implementations forward to the control's own Visible and Enabled.
        /// </summary>
        bool IEditor.Visible
        {
            get { return Visible; }
            set { Visible = value; }
        }
        bool IEditor.Enabled
        {
            get { return Enabled; }
            set { Enabled = value; }
        }
        #endregion
    }
}
