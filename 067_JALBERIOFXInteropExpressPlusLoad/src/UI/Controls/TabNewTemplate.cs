/*
 * Collects the fields of a template to be created and returns them as a CreateTemplateResult.
 * Choosing a category refills the model list from that category. Changes to the name or model
 * raise Validate so the owner can check IsValid again, while author, revision and description are
 * free text that validity ignores. Validate is declared with new, so handlers must be attached
 * through a TabNewTemplate reference to receive it.
 */
using System;
using System.Windows.Forms;
using JALBERIO.FX.Interop.ExpressPlusLoader.ApplicationSelector.Utility;

namespace JALBERIO.FX.Interop.ExpressPlusLoader.ApplicationSelector.UI.Controls
{
    /// <summary>
    /// "Create New Template": name, category and model of the new template.
    /// </summary>
    internal class TabNewTemplate : TabStandard
    {
        /// <summary>
        /// Raised when an entry changes, so the owner can check IsValid.
        /// </summary>
        public new event EventHandler Validate;

        private TextBox _txtName;
        private ComboBox _cbCategory;
        private ComboBox _cbModel;
        private TextBox _txtDescription;
        private TextBox _txtAuthor;
        private TextBox _txtRevision;

        public TabNewTemplate()
        {
            InitializeComponent();
            _cbCategory.SelectedIndexChanged += new EventHandler(_cbCategory_SelectedIndexChanged);
            _txtName.TextChanged += new EventHandler(_entry_Changed);
            _cbModel.SelectedIndexChanged += new EventHandler(_entry_Changed);
        }

        internal void Init(DefaultCategories categories)
        {
            _cbCategory.Items.Clear();
            foreach (Category c in categories) _cbCategory.Items.Add(c);
            // Init selects no category, so the model list stays empty and IsValid is false until
            // the user picks one.
            _txtAuthor.Text = Environment.UserName;
            _txtRevision.Text = "1.0.0";
        }

        internal override bool IsValid()
        {
            return _txtName.Text.Trim().Length > 0 && _cbCategory.SelectedItem != null && _cbModel.SelectedItem != null;
        }

        internal override IApplicationSelectorResult GetResult()
        {
            // Call only when IsValid holds, since a null category or model selection would throw
            // here. The category is passed on as its ToString text.
            return new CreateTemplateResult(_txtName.Text.Trim(), _cbCategory.SelectedItem.ToString(), (string)_cbModel.SelectedItem,
                _txtDescription.Text, _txtAuthor.Text, _txtRevision.Text);
        }

        void _cbCategory_SelectedIndexChanged(object sender, EventArgs e)
        {
            _cbModel.Items.Clear();
            Category c = _cbCategory.SelectedItem as Category;
            if (c != null) foreach (string m in c.Models) _cbModel.Items.Add(m);
            // Selecting the first model makes the tab valid as soon as a category with models is
            // chosen. It also raises the model box's own change event, so Validate can fire twice.
            if (_cbModel.Items.Count > 0) _cbModel.SelectedIndex = 0;
            _entry_Changed(sender, e);
        }

        void _entry_Changed(object sender, EventArgs e)
        {
            if (Validate != null) Validate(this, EventArgs.Empty);
        }

        private void InitializeComponent()
        {
            this._txtName = new System.Windows.Forms.TextBox();
            this._cbCategory = new System.Windows.Forms.ComboBox();
            this._cbModel = new System.Windows.Forms.ComboBox();
            this._txtDescription = new System.Windows.Forms.TextBox();
            this._txtAuthor = new System.Windows.Forms.TextBox();
            this._txtRevision = new System.Windows.Forms.TextBox();
            this.SuspendLayout();
            string[] captions = { "Name:", "Category:", "Model:", "Author:", "Revision:", "Description:" };
            Control[] entries = { _txtName, _cbCategory, _cbModel, _txtAuthor, _txtRevision, _txtDescription };
            for (int i = 0; i < entries.Length; i++)
            {
                Label label = new Label();
                label.Text = captions[i];
                label.Location = new System.Drawing.Point(12, 16 + i * 30);
                label.Size = new System.Drawing.Size(90, 20);
                entries[i].Location = new System.Drawing.Point(108, 12 + i * 30);
                entries[i].Size = new System.Drawing.Size(300, 20);
                entries[i].TabIndex = i;
                this.Controls.Add(label);
                this.Controls.Add(entries[i]);
            }
            this._txtName.Name = "_txtName";
            this._cbCategory.Name = "_cbCategory";
            this._cbCategory.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this._cbModel.Name = "_cbModel";
            this._cbModel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this._txtAuthor.Name = "_txtAuthor";
            this._txtRevision.Name = "_txtRevision";
            this._txtDescription.Name = "_txtDescription";
            this._txtDescription.Multiline = true;
            this._txtDescription.Size = new System.Drawing.Size(400, 90);
            this.Size = new System.Drawing.Size(530, 301);
            this.ResumeLayout(false);
        }
    }
}
