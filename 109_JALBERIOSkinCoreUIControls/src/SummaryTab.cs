/*
 * Shows one summary tab as a read-only list, refreshed on demand. The two-argument constructor
 * copies the tab's description and header image into the header. UpdateContents rebuilds every row
 * from the browsable properties of the tab's EditableUnit, turning each value into text through
 * the property's own converter with a SummaryContext, and files rows under groups that GetGroup
 * creates as needed. Clean empties the list until the next UpdateContents.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace JALBERIO.Skin.Core.UI.Controls
{
    /// <summary>
    /// Page of a summary tab: lists the name, current value and description of each visible
    /// variable of the tab's unit, grouped by their SummaryGroup.
    /// </summary>
    public class SummaryTab : UserControl
    {
        /// <summary>
        /// Stays null when the parameterless constructor is used, and UpdateContents reads it
        /// without a check, so only pages built with a Tab can be updated.
        /// </summary>
        private Tab mTab;
        private int mIndex;

        private SkinTabHeader tabHeader;
        private ListView lvSummary;
        private ColumnHeader colName;
        private ColumnHeader colValue;
        private ColumnHeader colDescription;
        private IContainer components;

        public SummaryTab()
        {
            InitializeComponent();
        }

        public SummaryTab(Tab tab, int index)
            : this()
        {
            mTab = tab;
            mIndex = index;
            tabHeader.GradientLabel.Text = tab.Description;
            // A tab without a header image sets null, so the header shows no image.
            tabHeader.HeaderImage = (tab.HeaderImage != null) ? tab.HeaderImage.Image : null;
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
            this.tabHeader = new SkinTabHeader();
            this.lvSummary = new ListView();
            this.colName = new ColumnHeader();
            this.colValue = new ColumnHeader();
            this.colDescription = new ColumnHeader();
            this.SuspendLayout();
            // 
            // tabHeader
            // 
            this.tabHeader.Dock = DockStyle.Top;
            this.tabHeader.Name = "tabHeader";
            this.tabHeader.TabIndex = 0;
            // 
            // lvSummary
            // 
            this.colName.Text = "Name";
            this.colName.Width = 180;
            this.colValue.Text = "Value";
            this.colValue.Width = 120;
            this.colDescription.Text = "Description";
            this.colDescription.Width = 200;
            this.lvSummary.Columns.AddRange(new ColumnHeader[] { this.colName, this.colValue, this.colDescription });
            this.lvSummary.Dock = DockStyle.Fill;
            this.lvSummary.FullRowSelect = true;
            this.lvSummary.HeaderStyle = ColumnHeaderStyle.Nonclickable;
            this.lvSummary.Name = "lvSummary";
            this.lvSummary.TabIndex = 1;
            this.lvSummary.View = View.Details;
            // 
            // SummaryTab
            // 
            this.Controls.Add(this.lvSummary);
            this.Controls.Add(this.tabHeader);
            this.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.Name = "SummaryTab";
            this.Size = new Size(502, 300);
            this.ResumeLayout(false);
        }

        /// <summary>
        /// The skin tab summarized by this page.
        /// </summary>
        public Tab Tab
        {
            get { return mTab; }
        }

        /// <summary>
        /// Position of the tab in the skin definition.
        /// </summary>
        public int Index
        {
            get { return mIndex; }
        }

        /// <summary>
        /// Header of the page, styled by the SkinManager.
        /// </summary>
        internal SkinTabHeader Header
        {
            get { return tabHeader; }
        }

        /// <summary>
        /// Rows of the summary: name, value and description sub-items.
        /// </summary>
        internal ListView List
        {
            get { return lvSummary; }
        }

        /// <summary>
        /// Reads the unit's visible variables again and rebuilds the rows, the values formatted
        /// as the grid shows them (decimals, units, enum texts).
        /// </summary>
        public void UpdateContents()
        {
            EditableUnit unit = mTab.EditableUnit;

            // Repainting is held until every row is added, so the list does not redraw once per
            // property.
            lvSummary.BeginUpdate();
            lvSummary.Items.Clear();
            // Groups are cleared with the rows so that a group no property names any more does not
            // remain as an empty header.
            lvSummary.Groups.Clear();
            // Properties marked Browsable(false) are skipped; those without the attribute count as
            // browsable.
            foreach (PropertyDescriptor pd in TypeDescriptor.GetProperties(unit, new Attribute[] { BrowsableAttribute.Yes }))
            {
                object value = pd.GetValue(unit);
                // The context hands the converter the unit and the descriptor, so attributes such
                // as decimals or units apply as they do in the grid.
                string text = pd.Converter.ConvertToString(new SummaryContext(unit, pd), value);

                ListViewItem item = new ListViewItem(new string[] { pd.DisplayName, text, pd.Description });
                SummaryGroupAttribute group = (SummaryGroupAttribute)pd.Attributes[typeof(SummaryGroupAttribute)];
                // Without a group name the row is left out of every named group.
                if (group != null && group.Text != null)
                {
                    item.Group = GetGroup(group.Text);
                }
                lvSummary.Items.Add(item);
            }
            lvSummary.EndUpdate();
        }

        /// <summary>
        /// Removes the rows.
        /// </summary>
        public void Clean()
        {
            lvSummary.Items.Clear();
            lvSummary.Groups.Clear();
        }

        /// <summary>
        /// Finds groups by header text and creates each one once, with key and header both the
        /// text: rows in "A", "A", "B" give two groups.
        /// </summary>
        private ListViewGroup GetGroup(string text)
        {
            foreach (ListViewGroup group in lvSummary.Groups)
            {
                if (group.Header == text)
                {
                    return group;
                }
            }
            return lvSummary.Groups.Add(text, text);
        }

        /// <summary>
        /// Context the skin converters read the unit and the property attributes from.
        /// </summary>
        private class SummaryContext : ITypeDescriptorContext
        {
            private object mInstance;
            private PropertyDescriptor mDescriptor;

            internal SummaryContext(object instance, PropertyDescriptor descriptor)
            {
                mInstance = instance;
                mDescriptor = descriptor;
            }

            public IContainer Container { get { return null; } }
            public object Instance { get { return mInstance; } }
            public PropertyDescriptor PropertyDescriptor { get { return mDescriptor; } }
            /// <summary>
            /// Returning false refuses any change, since the context is only used to read values.
            /// </summary>
            public bool OnComponentChanging() { return false; }
            public void OnComponentChanged() { }
            public object GetService(Type serviceType) { return null; }
        }
    }
}
