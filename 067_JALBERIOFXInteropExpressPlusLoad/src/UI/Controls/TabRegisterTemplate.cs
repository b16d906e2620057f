/*
 * Lists every template in the repository at the configured source path, one row per template with
 * its category, revision and GUID, and lets the user install a chosen file or uninstall the
 * selected row. Init must run before the page is used: it stores the source path and the .apx flag
 * that the file dialog and every repository call depend on, enables or disables both buttons, and
 * fills the list. After each install or uninstall, the instance returned by GetInstance reloads
 * its categories from the path and the list is rebuilt, so the rows follow the repository.
 */
using System;
using System.Windows.Forms;
using JALBERIO.FX.Interop.ExpressPlusLoader.ApplicationSelector.Utility;

namespace JALBERIO.FX.Interop.ExpressPlusLoader.ApplicationSelector.UI.Controls
{
    /// <summary>
    /// "Install Template": the installed templates, with install (.dbe package, or .apx when
    /// allowed) and uninstall.
    /// </summary>
    internal class TabRegisterTemplate : TabStandard
    {
        /// <summary>
        /// Null until Init sets it; every CreateInstance and LoadCategories call in this class uses
        /// it.
        /// </summary>
        string m_SourcePath;
        /// <summary>
        /// Selects which of the two file dialog filters the install button offers.
        /// </summary>
        bool m_AllowApxInstall;

        private ListView _lvTemplates;
        private Button _btnInstall;
        private Button _btnUninstall;

        public TabRegisterTemplate()
        {
            InitializeComponent();
            // The handlers are attached after InitializeComponent because the buttons exist only
            // once it has run.
            _btnInstall.Click += new EventHandler(_btnInstall_Click);
            _btnUninstall.Click += new EventHandler(_btnUninstall_Click);
        }

        internal void Init(string sourcePath, bool allowChanges, bool allowApxInstall)
        {
            m_SourcePath = sourcePath;
            m_AllowApxInstall = allowApxInstall;
            // When allowChanges is false, the list still fills but neither button can be used.
            _btnInstall.Enabled = allowChanges;
            _btnUninstall.Enabled = allowChanges;
            RefreshData();
        }

        internal override void RefreshData()
        {
            // Cleared first so that repeated refreshes do not duplicate rows.
            _lvTemplates.Items.Clear();
            TemplatesRepository rep = TemplatesRepository.CreateInstance(m_SourcePath);
            foreach (TemplateCategory cat in rep.Categories)
            {
                foreach (TemplateInfo ti in cat.Templates)
                {
                    // The cell order matches the columns added in InitializeComponent: Name,
                    // Category, Revision, GUID.
                    ListViewItem item = new ListViewItem(new string[] { ti.Name, cat.Name, ti.Revision, ti.GUID });
                    // The uninstall handler reads this TemplateInfo back from the selected row.
                    item.Tag = ti;
                    _lvTemplates.Items.Add(item);
                }
            }
        }

        internal override IApplicationSelectorResult GetResult()
        {
            // Returns a new AppWizardsSettingsResult instead of the base Result built from the tab
            // model.
            return new AppWizardsSettingsResult();
        }

        /// <summary>
        /// Installs a template file and reloads the repository; false when it was not installed.
        /// </summary>
        internal bool Install(string fileName)
        {
            bool ret;
            try
            {
                ret = TemplateRegistrar.Register(fileName, TemplatesRepository.CreateInstance(m_SourcePath));
            }
            catch (TemplateRegistrationException ex)
            {
                // Only TemplateRegistrationException is caught and shown as a warning; any other
                // exception reaches the caller.
                MessageBox.Show(ex.Message, "Install Template", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                ret = false;
            }
            // The reload and refresh run whether registration returned true, returned false or
            // threw, so the list always matches the repository afterwards.
            TemplatesRepository.GetInstance().LoadCategories(m_SourcePath);
            RefreshData();
            return ret;
        }

        void _btnInstall_Click(object sender, EventArgs e)
        {
            OpenFileDialog d = new OpenFileDialog();
            // When .apx is allowed, one filter covers both extensions; otherwise only .dbe
            // packages are offered.
            d.Filter = m_AllowApxInstall ? "Template (*.dbe;*.apx)|*.dbe;*.apx" : "Template package (*.dbe)|*.dbe";
            // Cancelling the dialog changes nothing, and this handler ignores Install's return
            // value.
            if (d.ShowDialog() == DialogResult.OK) Install(d.FileName);
        }

        void _btnUninstall_Click(object sender, EventArgs e)
        {
            // MultiSelect is off, so this returns only when no row is selected.
            if (_lvTemplates.SelectedItems.Count != 1) return;
            // Unregister is not in a try block, so any exception it throws leaves this handler
            // before the reload.
            TemplateRegistrar.Unregister((TemplateInfo)_lvTemplates.SelectedItems[0].Tag);
            TemplatesRepository.GetInstance().LoadCategories(m_SourcePath);
            RefreshData();
        }

        private void InitializeComponent()
        {
            this._lvTemplates = new System.Windows.Forms.ListView();
            this._btnInstall = new System.Windows.Forms.Button();
            this._btnUninstall = new System.Windows.Forms.Button();
            this.SuspendLayout();
            this._lvTemplates.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this._lvTemplates.Columns.Add("Name", 200);
            this._lvTemplates.Columns.Add("Category", 120);
            this._lvTemplates.Columns.Add("Revision", 70);
            this._lvTemplates.Columns.Add("GUID", 100);
            this._lvTemplates.FullRowSelect = true;
            this._lvTemplates.HideSelection = false;
            this._lvTemplates.MultiSelect = false;
            this._lvTemplates.Location = new System.Drawing.Point(8, 8);
            this._lvTemplates.Name = "_lvTemplates";
            this._lvTemplates.Size = new System.Drawing.Size(506, 280);
            this._lvTemplates.TabIndex = 0;
            this._lvTemplates.View = System.Windows.Forms.View.Details;
            this._btnInstall.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this._btnInstall.Location = new System.Drawing.Point(336, 298);
            this._btnInstall.Name = "_btnInstall";
            this._btnInstall.Size = new System.Drawing.Size(86, 26);
            this._btnInstall.TabIndex = 1;
            this._btnInstall.Text = "&Install...";
            this._btnUninstall.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this._btnUninstall.Location = new System.Drawing.Point(428, 298);
            this._btnUninstall.Name = "_btnUninstall";
            this._btnUninstall.Size = new System.Drawing.Size(86, 26);
            this._btnUninstall.TabIndex = 2;
            this._btnUninstall.Text = "&Uninstall";
            this.Controls.Add(this._lvTemplates);
            this.Controls.Add(this._btnInstall);
            this.Controls.Add(this._btnUninstall);
            this.Size = new System.Drawing.Size(522, 334);
            this.ResumeLayout(false);
        }
    }
}
