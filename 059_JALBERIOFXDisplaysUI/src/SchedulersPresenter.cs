using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Schedulers;
using JALBERIO.FX.Displays.UI.Controls;
using System;
using System.ComponentModel;

namespace JALBERIO.FX.Displays.UI
{
    /// <summary>
    /// Represents the presenter for the schedulers editor.
    /// </summary>
    internal class SchedulersPresenter : PresenterBase
    {
        #region — auto properties —

        /// <summary>
        /// Occurs when the first scheduler is selected.
        /// </summary>
        public event EventHandler SchedulersCreated;

        /// <summary>
        /// Occurs when no scheduler is selected anymore.
        /// </summary>
        public event EventHandler SchedulersDeleted;

        #endregion

        #region — OnSchedulersCreated —

        /// <summary>
        /// Raises the <see cref="E:SchedulersCreated"/> event.
        /// </summary>
        protected virtual void OnSchedulersCreated()
        {
            if (SchedulersCreated != null) SchedulersCreated(this, EventArgs.Empty);
        }

        #endregion

        #region — OnSchedulersDeleted —

        /// <summary>
        /// Raises the <see cref="E:SchedulersDeleted"/> event.
        /// </summary>
        protected virtual void OnSchedulersDeleted()
        {
            if (SchedulersDeleted != null) SchedulersDeleted(this, EventArgs.Empty);
        }

        #endregion

        #region — constructor —

        /// <summary>
        /// Initializes a new instance of the <see cref="SchedulersPresenter"/> class.
        /// </summary>
        /// <param name="displayApplication">The display application.</param>
        /// <param name="eventsEditor">The events editor.</param>
        /// <exception cref="System.ArgumentNullException"></exception>
        public SchedulersPresenter(IDisplayApplication displayApplication, ISchedulersEditor eventsEditor)
        {
            // The editor is checked first, so when both arguments are null the exception names
            // eventsEditor.
            if (eventsEditor == null) throw new ArgumentNullException("eventsEditor", "Parameter cannot be null.");
            if (displayApplication == null) throw new ArgumentNullException("displayApplication", "Parameter cannot be null.");

            mApplication = displayApplication;
            mEditor = eventsEditor;

            _init();
        }

        #endregion

        #region — private data members —

        /// <summary>
        /// The display application
        /// </summary>
        IDisplayApplication mApplication = null;
        /// <summary>
        /// The events editor
        /// </summary>
        ISchedulersEditor mEditor = null;

        #endregion

        #region — UpdateAccountLevels —

        /// <summary>
        /// Updates the account levels of the Scheduler items.
        /// </summary>
        public override void UpdateAccountLevels()
        {
            mEditor.SyncronizeAccountLevels();
        }

        #endregion UpdateAccountLevels

        #region — HasErrors —
        /// <summary>
        /// Gets a value indicating whether this instance has errors.
        /// </summary>
        /// <value>
        /// <c>true</c> if this instance has errors; otherwise, <c>false</c>.
        /// </value>
        public override bool HasErrors
        {
            get { return mEditor.HasErrors; }
        }

        #endregion

        #region — Name —

        /// <summary>
        /// Gets the name of this component.
        /// </summary>
        [Browsable(false)]
        public override string Name => "Schedulers";

        #endregion

        #region — Reinitialize public method —

        /// <summary>
        /// Reinitializes this instance.
        /// </summary>
        public override void Reload()
        {
            _init();
        }
        #endregion

        #region — CommitEdit —

        /// <summary>
        /// Commits the edit.
        /// </summary>
        public override void CommitEdit()
        {
            mEditor.EndEdit();
        }

        #endregion

        #region — internal methods —

        /// <summary>
        /// Determines the selected Schedulers items.
        /// </summary>
        /// <returns>The count of the selected Schedulers items.</returns>
        int SelectedSchedulers()
        {
            int selectedSchedulers = 0;
            // The result counts schedulers whose IsActive flag is set, not all the schedulers in
            // the collection.
            foreach (IApplicationScheduler applicationScheduler in mApplication.ApplicationSchedulers)
            {
                if (applicationScheduler.IsActive) selectedSchedulers++;
            }

            return selectedSchedulers;
        }
        /// <summary>
        /// Initializes this instance.
        /// </summary>
        void _init()
        {
            mEditor.SetContents(mApplication.ApplicationSchedulers, mApplication.AvailablePasswordLevels, mApplication.Display);
            // The baseline is taken before subscribing, so schedulers already active at load time
            // do not raise SchedulersCreated.
            mPreviouslySelectedSchedulers = SelectedSchedulers();
            // Each call to this method subscribes another handler, and Reload calls it again, so
            // after a reload the comparison runs once per subscription and the events can be
            // raised more than once.
            mEditor.SchedulersSelectionChanged += (e, q) =>
            {
                var selectedSchedulers = SelectedSchedulers();
                // Raised only on the move from zero active schedulers to exactly one; a jump from
                // zero straight to two or more raises nothing.
                if (mPreviouslySelectedSchedulers == 0 && selectedSchedulers == 1)
                    OnSchedulersCreated();
                // Raised when the count falls from any positive value to zero, so it fires once
                // however many schedulers were active before.
                if (mPreviouslySelectedSchedulers > 0 && selectedSchedulers == 0)
                    OnSchedulersDeleted();

                // The count is stored after every change so the next notification compares against
                // the latest state.
                mPreviouslySelectedSchedulers = selectedSchedulers;
            };
        }

        #endregion internal methods

        int mPreviouslySelectedSchedulers = 0;
    }
}
