/*
 * Edits a button's tasks in place. Initialize supplies the tasks that can be picked, the
 * validation-time values, the maximum count and the builder. SetTasks loads the current set, and
 * Add, Remove and time changes act on that stored set, which GetTasks returns. List and combo rows
 * wrap each object in ItemText, so a row shows a name but keeps the object. Each edit runs
 * UpdateButtons and raises StatusChanged, except between BeginInit and EndInit.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using JALBERIO.Common.Collections;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Buttons;

namespace JALBERIO.FX.Displays.UI.Controls
{
    /// <summary>
    /// Edits the tasks of a button: the list of tasks, a task picked among the supported ones and
    /// its validation time.
    /// </summary>
    public partial class TaskCollectionEditor : UserControl, ITaskCollectionEditor
    {
        private IApplicationButtonBuilder mBuilder;
        /// <summary>
        /// Starts as an empty set, so GetIsValid and UpdateButtons work even before SetTasks is
        /// called.
        /// </summary>
        private GenericSet<IApplicationTask> mTasks = new GenericSet<IApplicationTask>();
        /// <summary>
        /// Zero until Initialize runs, which keeps Add disabled until then.
        /// </summary>
        private int mMaxTaskCount;
        private bool mInitializing = false;
        private bool mIsValidationTimeEditable = true;
        /// <summary>
        /// When true, the time combo is disabled whatever IsValidationTimeEditable says.
        /// </summary>
        private bool mIsValidationTimeStatic = false;

        public TaskCollectionEditor()
        {
            InitializeComponent();
        }

        public event EventHandler StatusChanged;
        public event EventHandler SelectedTaskChanged;

        public void BeginInit()
        {
            mInitializing = true;
        }

        public void EndInit()
        {
            mInitializing = false;
        }

        public void Initialize(IDisplayApplication application, GenericSet<ITask> tasks, List<int> values, int maxTaskCount, IApplicationButtonBuilder applicationButtonBuilder)
        {
            mBuilder = applicationButtonBuilder;
            mMaxTaskCount = maxTaskCount;

            cboTask.Items.Clear();
            // tasks and values must not be null, because foreach over null throws.
            foreach (ITask task in tasks)
                cboTask.Items.Add(new ItemText(task, task.Name));

            cboTime.Items.Clear();
            foreach (int value in values)
                cboTime.Items.Add(value);

            UpdateButtons();
        }

        public void SetTasks(GenericSet<IApplicationTask> tasks)
        {
            // A null argument becomes an empty set, so the later Count checks never see null.
            mTasks = tasks ?? new GenericSet<IApplicationTask>();
            lstTasks.Items.Clear();
            foreach (IApplicationTask task in mTasks)
                lstTasks.Items.Add(new ItemText(task, task.Name));
            UpdateButtons();
        }

        public GenericSet<IApplicationTask> GetTasks()
        {
            return mTasks;
        }

        public bool GetIsValid()
        {
            // With a maximum of 3, three tasks are valid and four are not; Add stops at the
            // maximum, so only a set given to SetTasks can exceed it.
            return mTasks.Count <= mMaxTaskCount;
        }

        public bool SelectTask(IApplicationTask task)
        {
            // Matches the task by reference. Returns false and leaves the selection unchanged when
            // the task is not listed.
            foreach (ItemText item in lstTasks.Items)
            {
                if (item.Item == task)
                {
                    lstTasks.SelectedItem = item;
                    return true;
                }
            }
            return false;
        }

        public bool IsValidationTimeEditable
        {
            get { return mIsValidationTimeEditable; }
            set
            {
                mIsValidationTimeEditable = value;
                // Enabled only if editable and not static; for example, editable true with static
                // true leaves the combo disabled.
                cboTime.Enabled = value && !mIsValidationTimeStatic;
            }
        }

        public bool IsValidationTimeStatic
        {
            get { return mIsValidationTimeStatic; }
            set
            {
                mIsValidationTimeStatic = value;
                cboTime.Enabled = mIsValidationTimeEditable && !value;
            }
        }

        public IApplicationTask SelectedTask
        {
            get
            {
                ItemText item = lstTasks.SelectedItem as ItemText;
                return item != null ? (IApplicationTask)item.Item : null;
            }
        }

        private void UpdateButtons()
        {
            // Add needs a picked task, room under the maximum and a builder; with a maximum of 2
            // and two tasks listed it is disabled.
            btnAdd.Enabled = cboTask.SelectedItem != null && mTasks.Count < mMaxTaskCount && mBuilder != null;
            btnRemove.Enabled = lstTasks.SelectedItem != null;
        }

        private void OnStatusChanged()
        {
            UpdateButtons();
            if (!mInitializing && StatusChanged != null)
                StatusChanged(this, EventArgs.Empty);
        }

        private void btnAdd_Click(object sender, EventArgs e)
        {
            ItemText item = cboTask.SelectedItem as ItemText;
            if (item == null) return;

            IApplicationTask task = mBuilder.CreateApplicationTask((ITask)item.Item);
            // Without a chosen time, the task keeps the validation time the builder gave it.
            if (cboTime.SelectedItem != null)
                task.ValidationTime = (int)cboTime.SelectedItem;
            mTasks.Add(task);
            lstTasks.Items.Add(new ItemText(task, task.Name));
            OnStatusChanged();
        }

        private void btnRemove_Click(object sender, EventArgs e)
        {
            ItemText item = lstTasks.SelectedItem as ItemText;
            if (item == null) return;

            // The wrapped object is removed from the set and the wrapper from the list, so the two
            // stay in step.
            mTasks.Remove((IApplicationTask)item.Item);
            lstTasks.Items.Remove(item);
            OnStatusChanged();
        }

        private void cboTime_SelectedIndexChanged(object sender, EventArgs e)
        {
            IApplicationTask task = SelectedTask;
            // Writes and signals only on a real change, so selecting a row, which sets the combo
            // to the task's own time, raises no StatusChanged.
            if (task != null && cboTime.SelectedItem != null && task.ValidationTime != (int)cboTime.SelectedItem)
            {
                task.ValidationTime = (int)cboTime.SelectedItem;
                OnStatusChanged();
            }
        }

        private void cboTask_SelectedIndexChanged(object sender, EventArgs e)
        {
            UpdateButtons();
        }

        private void lstTasks_SelectedIndexChanged(object sender, EventArgs e)
        {
            IApplicationTask task = SelectedTask;
            // Updates the combo only when the task's time is one of the offered values; otherwise
            // the combo keeps its previous choice.
            if (task != null && cboTime.Items.Contains(task.ValidationTime))
                cboTime.SelectedItem = task.ValidationTime;
            UpdateButtons();
            if (SelectedTaskChanged != null)
                SelectedTaskChanged(this, EventArgs.Empty);
        }

        /// <summary>
        /// Pairs an object with its display text; ListBox and ComboBox show ToString(), so the row
        /// shows the name while Item keeps the object.
        /// </summary>
        private class ItemText
        {
            public readonly object Item;
            private readonly string mText;

            public ItemText(object item, string text)
            {
                Item = item;
                mText = text;
            }

            public override string ToString()
            {
                return mText;
            }
        }
    }
}
