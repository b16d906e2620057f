/*
 * Shows the schedulers' display names in a list whose row order matches the set's order, so a row
 * index picks the scheduler. LoadSelected copies the selected scheduler's name and its edit and
 * view password levels into the fields. EndEdit writes them back; it runs when the name box is
 * validated or when either level combo changes. The mLoading flag stops that write-back while the
 * fields are being loaded. Selection changes reload the fields and raise
 * SchedulersSelectionChanged.
 */
using System;
using System.Windows.Forms;
using JALBERIO.Common.Collections;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Accounts;
using JALBERIO.Common.Displays.Schedulers;

namespace JALBERIO.FX.Displays.UI.Controls
{
    /// <summary>
    /// Lists the schedulers; the one selected is edited below: display name and account levels.
    /// </summary>
    public partial class SchedulersEditor : UserControl, ISchedulersEditor
    {
        /// <summary>
        /// Row i of lstSchedulers stands for mSchedulers[i], because SetContents fills the list
        /// from this set in its enumeration order.
        /// </summary>
        private GenericSet<IApplicationScheduler> mSchedulers;
        private GenericSet<ILevel> mPasswordLevels;
        /// <summary>
        /// True while LoadSelected fills the fields, so the AccountLevelChanged events it triggers
        /// do not write partly loaded values back.
        /// </summary>
        private bool mLoading = false;

        public SchedulersEditor()
        {
            InitializeComponent();
        }

        public event EventHandler SchedulersSelectionChanged;

        public void BeginInit()
        {
        }

        public void EndInit()
        {
        }

        public void SetContents(GenericSet<IApplicationScheduler> schedulers, GenericSet<ILevel> passwordLevels, IDisplay display)
        {
            mSchedulers = schedulers;
            mPasswordLevels = passwordLevels;
            // display must not be null; it caps the name length and decides whether the level
            // combos are shown at all.
            txtName.MaxLength = display.MaxStringLength;
            cboEditLevel.Visible = cboViewLevel.Visible = display.SupportsPasswords;
            SyncronizeAccountLevels();

            // After the list is rebuilt there is no selection, so the following LoadSelected
            // clears the name box and disables every field until a row is picked.
            lstSchedulers.Items.Clear();
            if (schedulers != null)
                foreach (IApplicationScheduler scheduler in schedulers)
                    lstSchedulers.Items.Add(scheduler.DisplayName);
            LoadSelected();
        }

        public void SyncronizeAccountLevels()
        {
            cboEditLevel.SetLevels(mPasswordLevels);
            cboViewLevel.SetLevels(mPasswordLevels);
            // Reloads the fields so the combos show the selected scheduler's levels from the new
            // level list.
            LoadSelected();
        }

        public bool HasErrors
        {
            get
            {
                // True as soon as any scheduler has a null or empty name; a null or empty set has
                // no errors.
                if (mSchedulers != null)
                    foreach (IApplicationScheduler scheduler in mSchedulers)
                        if (string.IsNullOrEmpty(scheduler.DisplayName))
                            return true;
                return false;
            }
        }

        /// <summary>
        /// Writes the fields back to the selected scheduler.
        /// </summary>
        public void EndEdit()
        {
            IApplicationScheduler scheduler = SelectedScheduler;
            // Does nothing without a selection, or while LoadSelected is filling the fields.
            if (scheduler == null || mLoading) return;

            scheduler.DisplayName = txtName.Text;
            // A combo with no level chosen leaves the scheduler's current level as it is.
            if (cboEditLevel.SelectedAccountLevel != null) scheduler.EditPasswordLevel = cboEditLevel.SelectedAccountLevel;
            if (cboViewLevel.SelectedAccountLevel != null) scheduler.ViewPasswordLevel = cboViewLevel.SelectedAccountLevel;
            // Rewrites the row text so the list shows the edited name at once.
            lstSchedulers.Items[lstSchedulers.SelectedIndex] = scheduler.DisplayName;
        }

        private IApplicationScheduler SelectedScheduler
        {
            get
            {
                int index = lstSchedulers.SelectedIndex;
                // The bounds are checked against the set, so a row without a matching scheduler
                // gives null.
                return (mSchedulers != null && index >= 0 && index < mSchedulers.Count) ? mSchedulers[index] : null;
            }
        }

        private void LoadSelected()
        {
            IApplicationScheduler scheduler = SelectedScheduler;
            mLoading = true;
            txtName.Text = scheduler != null ? scheduler.DisplayName : "";
            if (scheduler != null)
            {
                cboEditLevel.SelectedAccountLevel = scheduler.EditPasswordLevel;
                cboViewLevel.SelectedAccountLevel = scheduler.ViewPasswordLevel;
            }
            // With no selection all fields are disabled, so nothing can be typed that EndEdit
            // would drop.
            txtName.Enabled = cboEditLevel.Enabled = cboViewLevel.Enabled = scheduler != null;
            mLoading = false;
        }

        private void lstSchedulers_SelectedIndexChanged(object sender, EventArgs e)
        {
            // The fields are reloaded before the event is raised, so handlers already see the new
            // selection's values.
            LoadSelected();
            if (SchedulersSelectionChanged != null)
                SchedulersSelectionChanged(this, EventArgs.Empty);
        }

        /// <summary>
        /// Also wired to both level combos' AccountLevelChanged, so a level change is written back
        /// straight away.
        /// </summary>
        private void txtName_Validated(object sender, EventArgs e)
        {
            EndEdit();
        }
    }
}
