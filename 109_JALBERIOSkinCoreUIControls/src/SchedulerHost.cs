/*
 * A WinForms user control hosts one of three scheduler editors for a tab's editable unit and
 * writes the edited value back to that unit's scheduler item. The constructor picks the editor by
 * model. Each Add method reads the unit's item and its status labels and values by reflection,
 * seeds the editor with the item's current value, and keeps the editor in mAssociatedScheduler.
 * Apply copies the editor's NewValue into mItem, Reload copies mItem.Value back into the editor,
 * and Resize stretches the editor over the upper part of the control.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;

using JALBERIO.Common.Items;

namespace JALBERIO.Skin.Core.UI.Controls
{
    public class SchedulerHost : UserControl
    {
        /// <summary>
        /// The number of pixels taken off the client height when the hosted editor is resized on
        /// Resize.
        /// </summary>
        const int UPPER_MARGIN = 80;

        private Button btnApply;
        /// <summary>
        /// Typed as object because it holds one of three different editor types, so every use tests
        /// for the concrete type. It stays null for an unrecognised model, so Reload, Apply and
        /// Resize then do nothing.
        /// </summary>
        private object mAssociatedScheduler;
        /// <summary>
        /// The item taken from the unit's SchedulerItem property. It feeds each editor's
        /// DefaultValue and receives NewValue on Apply.
        /// </summary>
        private IItem mItem;
        private GradientLabel TabInfo;
        private ToolTip ttMain;
        private IContainer components;

        #region Constructors

        public SchedulerHost()
        {
            InitializeComponent();
        }

        /// <summary>
        /// With the default branch, only the caption label and the Apply button are shown, and no
        /// item is read.
        /// </summary>
        public SchedulerHost(SchedulerModel model, Tab tab)
            : this()
        {
            TabInfo.Text = tab.Description;

            switch (model)
            {
                case SchedulerModel.OnOffScheduler:
                    AddOnOffScheduler(tab);
                    break;
                case SchedulerModel.OccupancyScheduler:
                    AddOccupancyScheduler(tab);
                    break;
                case SchedulerModel.Calendar:
                    AddCalendarScheduler(tab);
                    break;
                default:
                    break;
            }
        }
        #endregion

        #region Local Methods

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null)) {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// The button and label are anchored to the bottom, so they stay below the editor that
        /// Resize stretches above them.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new Container();
            this.btnApply = new Button();
            this.TabInfo = new GradientLabel();
            this.ttMain = new ToolTip(this.components);
            this.SuspendLayout();
            // 
            // btnApply
            // 
            this.btnApply.Anchor = (AnchorStyles.Bottom | AnchorStyles.Right);
            this.btnApply.FlatStyle = FlatStyle.System;
            this.btnApply.Location = new Point(457, 254);
            this.btnApply.Name = "btnApply";
            this.btnApply.Size = new Size(81, 24);
            this.btnApply.TabIndex = 2;
            this.btnApply.Text = "&Apply";
            this.ttMain.SetToolTip(this.btnApply, "Applies scheduler value");
            this.btnApply.Click += new EventHandler(this.btnApply_Click);
            // 
            // TabInfo
            // 
            this.TabInfo.Anchor = (AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right);
            this.TabInfo.Angle = 270;
            this.TabInfo.BorderStyle = BorderStyle.Fixed3D;
            this.TabInfo.EndColor = Color.FromArgb(123, 162, 231);
            this.TabInfo.Location = new Point(9, 254);
            this.TabInfo.Name = "TabInfo";
            this.TabInfo.Size = new Size(439, 24);
            this.TabInfo.StartColor = SystemColors.Control;
            this.TabInfo.TabIndex = 4;
            this.TabInfo.Text = "-";
            this.TabInfo.TextAlign = ContentAlignment.MiddleCenter;
            // 
            // SchedulerHost
            // 
            this.Controls.Add(this.TabInfo);
            this.Controls.Add(this.btnApply);
            this.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.Name = "SchedulerHost";
            this.Size = new Size(546, 286);
            this.Resize += new EventHandler(this.SchedulerHost_Resize);
            this.ResumeLayout(false);
        }

        /// <summary>
        /// mItem must be set before DefaultValue is assigned, because that assignment reads
        /// mItem.Value. The editor starts at (16, 51) with size 464x128 until the next Resize sizes
        /// and places it.
        /// </summary>
        void AddOccupancyScheduler(Tab tab)
        {
            EditableUnit ue = tab.EditableUnit;
            JALBERIO.UI.Editors.Items.Schedulers.OccupancyScheduler os = new JALBERIO.UI.Editors.Items.Schedulers.OccupancyScheduler();
            // Set up item
            mItem = GetSchedulerItem(ue);
            string[] states;
            Int32[] values;
            GetSchedulerStatus(ue, out states, out values);
            os.StatusLabel = states;
            os.StatusValue = values;
            os.DefaultValue = mItem.Value;
            SuspendLayout();
            os.Anchor = (AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right);
            os.Location = new Point(16, 16 + 35);
            os.Size = new Size(464, 128);
            Controls.Add(os);
            ResumeLayout();
            mAssociatedScheduler = os;
        }

        /// <summary>
        /// Follows the same steps as AddOccupancyScheduler, but hosts the exception-days editor.
        /// </summary>
        void AddCalendarScheduler(Tab tab)
        {
            EditableUnit ue = tab.EditableUnit;
            JALBERIO.UI.Editors.Items.Schedulers.ExceptionDaysScheduler os = new JALBERIO.UI.Editors.Items.Schedulers.ExceptionDaysScheduler();
            // Set up item
            mItem = GetSchedulerItem(ue);
            string[] states;
            Int32[] values;
            GetSchedulerStatus(ue, out states, out values);
            os.StatusLabel = states;
            os.StatusValue = values;
            os.DefaultValue = mItem.Value;
            SuspendLayout();
            os.Anchor = (AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right);
            os.Location = new Point(16, 16 + 35);
            os.Size = new Size(464, 128);
            Controls.Add(os);
            ResumeLayout();
            mAssociatedScheduler = os;
        }

        /// <summary>
        /// Follows the same steps as AddOccupancyScheduler, but hosts the on/off editor.
        /// </summary>
        void AddOnOffScheduler(Tab tab)
        {
            EditableUnit ue = tab.EditableUnit;
            JALBERIO.UI.Editors.Items.Schedulers.OnOffScheduler os = new JALBERIO.UI.Editors.Items.Schedulers.OnOffScheduler();
            // Set up item
            mItem = GetSchedulerItem(ue);
            string[] states;
            Int32[] values;
            GetSchedulerStatus(ue, out states, out values);
            os.StatusLabel = states;
            os.StatusValue = values;
            os.DefaultValue = mItem.Value;
            SuspendLayout();
            os.Anchor = (AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right);
            os.Location = new Point(16, 16 + 35);
            os.Size = new Size(464, 128);
            Controls.Add(os);
            ResumeLayout();
            mAssociatedScheduler = os;
        }

        /// <summary>
        /// Finds a public property named SchedulerItem on the unit's runtime type. The as cast
        /// gives null if the value is not an IItem. If the property does not exist, pi is null and
        /// the GetValue call throws.
        /// </summary>
        IItem GetSchedulerItem(EditableUnit unit)
        {
            Type unitType = unit.GetType();
            PropertyInfo pi = unitType.GetProperty("SchedulerItem");
            IItem item = pi.GetValue(unit, null) as IItem;

            return item;
        }

        /// <summary>
        /// The labels come from the unit's States property. The values are every member of its
        /// nested TabStates enum, taken from Enum.GetValues in ascending order. The Int32[] cast
        /// succeeds only when that enum has an int underlying type.
        /// </summary>
        void GetSchedulerStatus(EditableUnit unit, out string[] states, out int[] values)
        {
            Type unitType = unit.GetType();
            // Get states
            PropertyInfo pi = unitType.GetProperty("States");
            states = (string[])pi.GetValue(unit, null);
            // Get values
            Type unitValues = unitType.GetNestedType("TabStates");
            values = (Int32[])Enum.GetValues(unitValues);
        }

        /// <summary>
        /// Only the first matching type branch runs. With no editor hosted, none of the tests match
        /// and nothing changes.
        /// </summary>
        internal void Reload()
        {
            if (mAssociatedScheduler is JALBERIO.UI.Editors.Items.Schedulers.ExceptionDaysScheduler)
            {
                (mAssociatedScheduler as JALBERIO.UI.Editors.Items.Schedulers.ExceptionDaysScheduler).DefaultValue = mItem.Value;
                return;
            }
            else if (mAssociatedScheduler is JALBERIO.UI.Editors.Items.Schedulers.OnOffScheduler)
            {
                (mAssociatedScheduler as JALBERIO.UI.Editors.Items.Schedulers.OnOffScheduler).DefaultValue = mItem.Value;
                return;
            }
            else if (mAssociatedScheduler is JALBERIO.UI.Editors.Items.Schedulers.OccupancyScheduler)
            {
                (mAssociatedScheduler as JALBERIO.UI.Editors.Items.Schedulers.OccupancyScheduler).DefaultValue = mItem.Value;
            }

        }

        /// <summary>
        /// Any exception from reading NewValue or setting mItem.Value is shown in a message box and
        /// not passed on.
        /// </summary>
        private void btnApply_Click(object sender, EventArgs e)
        {
            try
            {
                if (mAssociatedScheduler is JALBERIO.UI.Editors.Items.Schedulers.ExceptionDaysScheduler)
                {
                    mItem.Value = (mAssociatedScheduler as JALBERIO.UI.Editors.Items.Schedulers.ExceptionDaysScheduler).NewValue;
                    return;
                }
                else if (mAssociatedScheduler is JALBERIO.UI.Editors.Items.Schedulers.OnOffScheduler)
                {
                    mItem.Value = (mAssociatedScheduler as JALBERIO.UI.Editors.Items.Schedulers.OnOffScheduler).NewValue;
                    return;
                }
                else if (mAssociatedScheduler is JALBERIO.UI.Editors.Items.Schedulers.OccupancyScheduler)
                {
                    mItem.Value = (mAssociatedScheduler as JALBERIO.UI.Editors.Items.Schedulers.OccupancyScheduler).NewValue;
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "Apply scheduler value", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
            }
        }

        /// <summary>
        /// Before any editor is added, _shc is null and the handler returns. Otherwise the editor
        /// fills the client width at y 30: a 546x286 client gives a 546x206 editor ending at 236,
        /// above the label and button at 254.
        /// </summary>
        private void SchedulerHost_Resize(object sender, EventArgs e)
        {
            Control _shc = mAssociatedScheduler as Control;
            if (_shc == null)
                return;
            Size z = this.ClientSize;
            z.Height -= UPPER_MARGIN;
            _shc.Size = z;
            _shc.Location = new Point(0, 0 + 30);
        }

        #endregion
    }
}
