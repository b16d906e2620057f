/*
 * Lets the user pick one template from an ITemplateProvider. The caller sets the provider, the
 * image lists and InitialDirectory before the form is shown, because OnLoad is where both lists
 * are filled. The default tab lists the provider's own templates, and the folder tab lists those
 * of the folder named in lblFolder. The selection on the visible tab drives the description label
 * and whether OK is enabled. OK stores that template for GetSelectedTemplate, and Cancel stores
 * null.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace JALBERIO.UI.Forms
{
    /// <summary>
    /// Lets the user pick a template: the provider's default templates on one tab, the templates of a
    /// chosen folder (InitialDirectory at first) on the other.
    /// </summary>
    internal class OpenTemplateDialogForm : Form
    {
        /// <summary>
        /// Without a provider the dialog still opens, but both lists stay empty and OK stays
        /// disabled.
        /// </summary>
        private ITemplateProvider m_oProvider;
        /// <summary>
        /// Written only by OK and Cancel, and reset on every load, so a dialog that is shown again
        /// never returns the previous choice.
        /// </summary>
        private ITemplate m_oSelectedTemplate;
        /// <summary>
        /// An empty path leaves the folder tab empty until the user browses.
        /// </summary>
        private string m_strInitialDirectory = string.Empty;
        private bool m_bGradientBackground;
        private Color m_oGradientColor1 = Color.White;
        private Color m_oGradientColor2 = Color.LightSteelBlue;

        private TabControl tabTemplates;
        private TabPage tabDefault;
        private TabPage tabUser;
        private ListView lvDefault;
        private ListView lvUser;
        private Label lblFolder;
        private Button btnBrowse;
        private Label lblDescription;
        private Button btnOK;
        private Button btnCancel;

        public OpenTemplateDialogForm()
        {
            InitializeComponent();
        }

        public string InitialDirectory
        {
            get { return m_strInitialDirectory; }
            set { m_strInitialDirectory = value; }
        }

        public bool GradientBackground
        {
            get { return m_bGradientBackground; }
            set
            {
                m_bGradientBackground = value;
                this.Invalidate();
            }
        }

        public Color GradientColor1
        {
            get { return m_oGradientColor1; }
            set
            {
                m_oGradientColor1 = value;
                this.Invalidate();
            }
        }

        public Color GradientColor2
        {
            get { return m_oGradientColor2; }
            set
            {
                m_oGradientColor2 = value;
                this.Invalidate();
            }
        }

        /// <summary>
        /// These lists are indexed by ITemplate.IconId, because pFillList uses IconId as the item's
        /// image index.
        /// </summary>
        public ImageList SmallDefaultImages
        {
            get { return this.lvDefault.SmallImageList; }
            set { this.lvDefault.SmallImageList = value; }
        }

        public ImageList LargeDefaultImages
        {
            get { return this.lvDefault.LargeImageList; }
            set { this.lvDefault.LargeImageList = value; }
        }

        public ImageList SmallUserImages
        {
            get { return this.lvUser.SmallImageList; }
            set { this.lvUser.SmallImageList = value; }
        }

        public ImageList LargeUserImages
        {
            get { return this.lvUser.LargeImageList; }
            set { this.lvUser.LargeImageList = value; }
        }

        public void SetTemplateProvider(ITemplateProvider oProvider)
        {
            m_oProvider = oProvider;
        }

        /// <summary>
        /// The template chosen with OK, or null when the dialog was cancelled.
        /// </summary>
        public ITemplate GetSelectedTemplate()
        {
            return m_oSelectedTemplate;
        }

        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);

            m_oSelectedTemplate = null;
            if (m_oProvider != null)
            {
                pFillList(this.lvDefault, m_oProvider.GetAvailableTemplates());
                // This is called even with an empty path, so the label and the folder list are
                // reset to match it.
                pLoadFolder(m_strInitialDirectory);
            }
            // No item is selected right after filling, so this normally leaves OK disabled and the
            // description empty.
            pShowSelection();
        }

        protected override void OnPaintBackground(PaintEventArgs e)
        {
            // Same guard as in the error dialog: an empty client area cannot take a gradient
            // brush.
            if (m_bGradientBackground && this.ClientRectangle.Width > 0 && this.ClientRectangle.Height > 0)
            {
                using (LinearGradientBrush oBrush = new LinearGradientBrush(this.ClientRectangle, m_oGradientColor1, m_oGradientColor2, LinearGradientMode.Vertical))
                {
                    e.Graphics.FillRectangle(oBrush, this.ClientRectangle);
                }
            }
            else
            {
                base.OnPaintBackground(e);
            }
        }

        /// <summary>
        /// The label also holds the current folder, and btnBrowse_Click reads it back as the
        /// starting path.
        /// </summary>
        private void pLoadFolder(string strPath)
        {
            this.lblFolder.Text = strPath;
            this.lvUser.Items.Clear();
            // An empty path does not reach the provider, and the list just cleared stays empty.
            if (m_oProvider != null && !string.IsNullOrEmpty(strPath))
            {
                pFillList(this.lvUser, m_oProvider.GetAvailableTemplates(strPath));
            }
        }

        private void pFillList(ListView oListView, IEnumerable<ITemplate> oTemplates)
        {
            // BeginUpdate holds back redrawing until EndUpdate, so a long template list is drawn
            // once rather than once per item.
            oListView.BeginUpdate();
            oListView.Items.Clear();
            if (oTemplates != null)
            {
                foreach (ITemplate oTemplate in oTemplates)
                {
                    // The same IconId picks the image from both the small and the large image list
                    // of this view.
                    ListViewItem oItem = new ListViewItem(oTemplate.Name, oTemplate.IconId);
                    // The template is kept in Tag, and pGetCurrentTemplate reads it back from
                    // there.
                    oItem.Tag = oTemplate;
                    oItem.ToolTipText = oTemplate.Description;
                    oListView.Items.Add(oItem);
                }
            }
            oListView.EndUpdate();
        }

        private ITemplate pGetCurrentTemplate()
        {
            // Only the list on the visible tab counts, so a selection left on the hidden tab is
            // ignored, and switching tabs makes the choice again.
            ListView oListView = (this.tabTemplates.SelectedTab == this.tabUser) ? this.lvUser : this.lvDefault;
            if (oListView.SelectedItems.Count == 0) return null;
            return oListView.SelectedItems[0].Tag as ITemplate;
        }

        private void pShowSelection()
        {
            ITemplate oTemplate = pGetCurrentTemplate();
            this.lblDescription.Text = (oTemplate != null) ? oTemplate.Description : string.Empty;
            this.btnOK.Enabled = (oTemplate != null);
        }

        private void lvTemplates_SelectedIndexChanged(object sender, EventArgs e)
        {
            pShowSelection();
        }

        private void lvTemplates_DoubleClick(object sender, EventArgs e)
        {
            // A double-click on empty space selects nothing, and then the dialog stays open.
            if (pGetCurrentTemplate() != null)
            {
                btnOK_Click(sender, e);
            }
        }

        private void tabTemplates_SelectedIndexChanged(object sender, EventArgs e)
        {
            pShowSelection();
        }

        private void btnBrowse_Click(object sender, EventArgs e)
        {
            using (FolderBrowserDialog oDialog = new FolderBrowserDialog())
            {
                oDialog.SelectedPath = this.lblFolder.Text;
                if (oDialog.ShowDialog(this) == DialogResult.OK)
                {
                    pLoadFolder(oDialog.SelectedPath);
                    // Reloading clears the folder list and its selection, so OK and the
                    // description must be brought up to date.
                    pShowSelection();
                }
            }
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            // The selection is read again here, so it matches what was visible when OK was
            // pressed.
            m_oSelectedTemplate = pGetCurrentTemplate();
            this.DialogResult = DialogResult.OK;
            this.Close();
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            m_oSelectedTemplate = null;
            this.DialogResult = DialogResult.Cancel;
            this.Close();
        }

        /// <summary>
        /// Both list views share the same selection and double-click handlers, and btnCancel is the
        /// CancelButton, so Escape runs btnCancel_Click.
        /// </summary>
        private void InitializeComponent()
        {
            this.tabTemplates = new TabControl();
            this.tabDefault = new TabPage();
            this.lvDefault = new ListView();
            this.tabUser = new TabPage();
            this.lvUser = new ListView();
            this.lblFolder = new Label();
            this.btnBrowse = new Button();
            this.lblDescription = new Label();
            this.btnOK = new Button();
            this.btnCancel = new Button();
            this.tabTemplates.SuspendLayout();
            this.tabDefault.SuspendLayout();
            this.tabUser.SuspendLayout();
            this.SuspendLayout();
            // 
            // tabTemplates
            // 
            this.tabTemplates.Anchor = ((AnchorStyles)((((AnchorStyles.Top | AnchorStyles.Bottom) | AnchorStyles.Left) | AnchorStyles.Right)));
            this.tabTemplates.Controls.Add(this.tabDefault);
            this.tabTemplates.Controls.Add(this.tabUser);
            this.tabTemplates.Location = new Point(12, 12);
            this.tabTemplates.Name = "tabTemplates";
            this.tabTemplates.SelectedIndex = 0;
            this.tabTemplates.Size = new Size(460, 260);
            this.tabTemplates.TabIndex = 0;
            this.tabTemplates.SelectedIndexChanged += new EventHandler(this.tabTemplates_SelectedIndexChanged);
            // 
            // tabDefault
            // 
            this.tabDefault.Controls.Add(this.lvDefault);
            this.tabDefault.Name = "tabDefault";
            this.tabDefault.Text = "Templates";
            // 
            // lvDefault
            // 
            this.lvDefault.Dock = DockStyle.Fill;
            this.lvDefault.HideSelection = false;
            this.lvDefault.MultiSelect = false;
            this.lvDefault.Name = "lvDefault";
            this.lvDefault.ShowItemToolTips = true;
            this.lvDefault.TabIndex = 0;
            this.lvDefault.SelectedIndexChanged += new EventHandler(this.lvTemplates_SelectedIndexChanged);
            this.lvDefault.DoubleClick += new EventHandler(this.lvTemplates_DoubleClick);
            // 
            // tabUser
            // 
            this.tabUser.Controls.Add(this.lvUser);
            this.tabUser.Controls.Add(this.lblFolder);
            this.tabUser.Controls.Add(this.btnBrowse);
            this.tabUser.Name = "tabUser";
            this.tabUser.Text = "From folder";
            // 
            // lvUser
            // 
            this.lvUser.Anchor = ((AnchorStyles)((((AnchorStyles.Top | AnchorStyles.Bottom) | AnchorStyles.Left) | AnchorStyles.Right)));
            this.lvUser.HideSelection = false;
            this.lvUser.Location = new Point(0, 32);
            this.lvUser.MultiSelect = false;
            this.lvUser.Name = "lvUser";
            this.lvUser.ShowItemToolTips = true;
            this.lvUser.Size = new Size(452, 202);
            this.lvUser.TabIndex = 1;
            this.lvUser.SelectedIndexChanged += new EventHandler(this.lvTemplates_SelectedIndexChanged);
            this.lvUser.DoubleClick += new EventHandler(this.lvTemplates_DoubleClick);
            // 
            // lblFolder
            // 
            this.lblFolder.Anchor = ((AnchorStyles)(((AnchorStyles.Top | AnchorStyles.Left) | AnchorStyles.Right)));
            this.lblFolder.AutoEllipsis = true;
            this.lblFolder.Location = new Point(6, 8);
            this.lblFolder.Name = "lblFolder";
            this.lblFolder.Size = new Size(360, 18);
            // 
            // btnBrowse
            // 
            this.btnBrowse.Anchor = ((AnchorStyles)((AnchorStyles.Top | AnchorStyles.Right)));
            this.btnBrowse.Location = new Point(372, 4);
            this.btnBrowse.Name = "btnBrowse";
            this.btnBrowse.Size = new Size(75, 23);
            this.btnBrowse.TabIndex = 0;
            this.btnBrowse.Text = "Browse...";
            this.btnBrowse.Click += new EventHandler(this.btnBrowse_Click);
            // 
            // lblDescription
            // 
            this.lblDescription.Anchor = ((AnchorStyles)(((AnchorStyles.Bottom | AnchorStyles.Left) | AnchorStyles.Right)));
            this.lblDescription.BackColor = Color.Transparent;
            this.lblDescription.Location = new Point(12, 280);
            this.lblDescription.Name = "lblDescription";
            this.lblDescription.Size = new Size(460, 32);
            // 
            // btnOK
            // 
            this.btnOK.Anchor = ((AnchorStyles)((AnchorStyles.Bottom | AnchorStyles.Right)));
            this.btnOK.Location = new Point(316, 320);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new Size(75, 23);
            this.btnOK.TabIndex = 1;
            this.btnOK.Text = "OK";
            this.btnOK.Click += new EventHandler(this.btnOK_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.Anchor = ((AnchorStyles)((AnchorStyles.Bottom | AnchorStyles.Right)));
            this.btnCancel.Location = new Point(397, 320);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new Size(75, 23);
            this.btnCancel.TabIndex = 2;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.Click += new EventHandler(this.btnCancel_Click);
            // 
            // OpenTemplateDialogForm
            // 
            this.AcceptButton = this.btnOK;
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.CancelButton = this.btnCancel;
            this.ClientSize = new Size(484, 355);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.lblDescription);
            this.Controls.Add(this.tabTemplates);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "OpenTemplateDialogForm";
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = "Open template";
            this.tabTemplates.ResumeLayout(false);
            this.tabDefault.ResumeLayout(false);
            this.tabUser.ResumeLayout(false);
            this.ResumeLayout(false);
        }
    }
}
