/*
 * Lists the repository's templates grouped by category and yields the chosen one as the tab's
 * result. RefreshData rebuilds the list from a repository read from the container's template path
 * and stores each TemplateInfo in its row's Tag. SelectedTemplate reads that Tag back, and both
 * IsValid and GetResult depend on it.
 */
using System;
using System.Windows.Forms;

namespace JALBERIO.FX.Interop.ExpressPlusLoader.ApplicationSelector.UI.Controls
{
    /// <summary>
    /// "Create Application From Template": the templates of the repository by category.
    /// </summary>
    internal class TabApplicationFromTemplate : TabStandard
    {
        private ListView _lvTemplates;
        private ColumnHeader _chName;
        private ColumnHeader _chModel;
        private ColumnHeader _chRevision;
        private Label _lblDescription;

        public TabApplicationFromTemplate()
        {
            InitializeComponent();
            _lvTemplates.SelectedIndexChanged += new EventHandler(_lvTemplates_SelectedIndexChanged);
        }

        internal override void RefreshData()
        {
            // Items and groups are both cleared so categories from an earlier refresh do not
            // linger. BeginUpdate and EndUpdate hold back repainting until the rebuild is done.
            _lvTemplates.BeginUpdate();
            _lvTemplates.Items.Clear();
            _lvTemplates.Groups.Clear();
            TemplatesRepository rep = TemplatesRepository.CreateInstance(Container.TemplatePath);
            foreach (TemplateCategory cat in rep.Categories)
            {
                ListViewGroup group = _lvTemplates.Groups.Add(cat.Id, cat.Name);
                foreach (TemplateInfo ti in cat.Templates)
                {
                    ListViewItem item = new ListViewItem(new string[] { ti.Name, ti.Model, ti.Revision }, group);
                    item.Tag = ti;
                    _lvTemplates.Items.Add(item);
                }
            }
            _lvTemplates.EndUpdate();
            // The rebuild drops any selection, so the description is cleared to match.
            _lblDescription.Text = string.Empty;
        }

        internal TemplateInfo SelectedTemplate
        {
            // Anything other than exactly one selected row, including none, gives null.
            get { return _lvTemplates.SelectedItems.Count == 1 ? (TemplateInfo)_lvTemplates.SelectedItems[0].Tag : null; }
        }

        internal override bool IsValid()
        {
            return SelectedTemplate != null && SelectedTemplate.IsValidTemplate;
        }

        internal override IApplicationSelectorResult GetResult()
        {
            // No selection, or a template marked invalid, gives UnknowError under this tab's
            // model, so callers see a status other than Completed.
            if (!IsValid())
                return new Result(eResultStatus.UnknowError, Tab.TabModel);
            return new ApplicationFromTemplateResult(SelectedTemplate);
        }

        void _lvTemplates_SelectedIndexChanged(object sender, EventArgs e)
        {
            TemplateInfo ti = SelectedTemplate;
            _lblDescription.Text = ti == null ? string.Empty : ti.Description;
        }

        private void InitializeComponent()
        {
            this._lvTemplates = new System.Windows.Forms.ListView();
            this._chName = new System.Windows.Forms.ColumnHeader();
            this._chModel = new System.Windows.Forms.ColumnHeader();
            this._chRevision = new System.Windows.Forms.ColumnHeader();
            this._lblDescription = new System.Windows.Forms.Label();
            this.SuspendLayout();
            this._lvTemplates.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this._lvTemplates.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] { this._chName, this._chModel, this._chRevision });
            this._lvTemplates.FullRowSelect = true;
            this._lvTemplates.HideSelection = false;
            this._lvTemplates.Location = new System.Drawing.Point(8, 8);
            this._lvTemplates.MultiSelect = false;
            this._lvTemplates.Name = "_lvTemplates";
            this._lvTemplates.Size = new System.Drawing.Size(560, 300);
            this._lvTemplates.TabIndex = 0;
            this._lvTemplates.View = System.Windows.Forms.View.Details;
            this._chName.Text = "Name";
            this._chName.Width = 240;
            this._chModel.Text = "Model";
            this._chModel.Width = 160;
            this._chRevision.Text = "Revision";
            this._chRevision.Width = 80;
            this._lblDescription.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this._lblDescription.Location = new System.Drawing.Point(8, 316);
            this._lblDescription.Name = "_lblDescription";
            this._lblDescription.Size = new System.Drawing.Size(560, 56);
            this._lblDescription.TabIndex = 1;
            this.Controls.Add(this._lblDescription);
            this.Controls.Add(this._lvTemplates);
            this.Size = new System.Drawing.Size(576, 380);
            this.ResumeLayout(false);
        }
    }
}
