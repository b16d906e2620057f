namespace JALBERIO.PlugIns.LON.GenericPlugIn
{
    partial class GenericPlugInMainForm
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(GenericPlugInMainForm));
            this.imageBox = new System.Windows.Forms.PictureBox();
            this.browseProfileTabItem = new DevComponents.DotNetBar.TabItem(this.components);
            this.browseProfileControlPanel = new DevComponents.DotNetBar.TabControlPanel();
            this.netProfileBrowserCtrl = new JALBERIO.PlugIns.LON.Common.NVsViewerControl();
            this.label1 = new System.Windows.Forms.Label();
            this.mainTabPanel1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.tabControl)).BeginInit();
            this.tabControl.SuspendLayout();
            this.browseProfileControlPanel.SuspendLayout();
            // 
            // mainInfoPanel
            // 
            this.mainInfoPanel.Location = new System.Drawing.Point(241, 1);
            this.mainInfoPanel.Name = "mainInfoPanel";
            this.mainInfoPanel.Size = new System.Drawing.Size(608, 302);
            this.mainInfoPanel.Style.Alignment = System.Drawing.StringAlignment.Center;
            this.mainInfoPanel.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground;
            this.mainInfoPanel.Style.BackColor2.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2;
            this.mainInfoPanel.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine;
            this.mainInfoPanel.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
            this.mainInfoPanel.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText;
            this.mainInfoPanel.Style.GradientAngle = 90;
            // 
            // mainTabPanel1
            // 
            this.mainTabPanel1.Controls.Add(this.label1);
            this.mainTabPanel1.Controls.Add(this.imageBox);
            this.mainTabPanel1.Name = "mainTabPanel1";
            this.mainTabPanel1.Size = new System.Drawing.Size(848, 302);
            this.mainTabPanel1.Style.Alignment = System.Drawing.StringAlignment.Center;
            this.mainTabPanel1.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground;
            this.mainTabPanel1.Style.BackColor2.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2;
            this.mainTabPanel1.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine;
            this.mainTabPanel1.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
            this.mainTabPanel1.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText;
            this.mainTabPanel1.Style.GradientAngle = 90;
            // 
            // barLeftDockSite
            // 
            this.barLeftDockSite.Name = "barLeftDockSite";
            this.barLeftDockSite.Size = new System.Drawing.Size(0, 330);
            // 
            // barRightDockSite
            // 
            this.barRightDockSite.Location = new System.Drawing.Point(850, 22);
            this.barRightDockSite.Name = "barRightDockSite";
            this.barRightDockSite.Size = new System.Drawing.Size(0, 330);
            // 
            // barTopDockSite
            // 
            this.barTopDockSite.Name = "barTopDockSite";
            this.barTopDockSite.Size = new System.Drawing.Size(850, 22);
            // 
            // barBottomDockSite
            // 
            this.barBottomDockSite.Location = new System.Drawing.Point(0, 352);
            this.barBottomDockSite.Name = "barBottomDockSite";
            this.barBottomDockSite.Size = new System.Drawing.Size(850, 20);
            // 
            // tabControl
            // 
            this.tabControl.Controls.Add(this.browseProfileControlPanel);
            this.tabControl.Name = "tabControl";
            this.tabControl.Size = new System.Drawing.Size(850, 330);
            this.tabControl.Tabs.Add(this.browseProfileTabItem);
            this.tabControl.Controls.SetChildIndex(this.browseProfileControlPanel, 0);
            this.tabControl.Controls.SetChildIndex(this.tabControlPanel1, 0);
            // 
            // tabControlPanel1
            // 
            this.tabControlPanel1.DockPadding.All = 1;
            this.tabControlPanel1.Name = "tabControlPanel1";
            this.tabControlPanel1.Size = new System.Drawing.Size(850, 304);
            this.tabControlPanel1.Style.BackColor1.Color = System.Drawing.Color.FromArgb(((int)(((byte)(142)))), ((int)(((byte)(179)))), ((int)(((byte)(231)))));
            this.tabControlPanel1.Style.BackColor2.Color = System.Drawing.Color.FromArgb(((int)(((byte)(223)))), ((int)(((byte)(237)))), ((int)(((byte)(254)))));
            this.tabControlPanel1.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine;
            this.tabControlPanel1.Style.BorderColor.Color = System.Drawing.Color.FromArgb(((int)(((byte)(59)))), ((int)(((byte)(97)))), ((int)(((byte)(156)))));
            this.tabControlPanel1.Style.BorderSide = DevComponents.DotNetBar.eBorderSide.Left | DevComponents.DotNetBar.eBorderSide.Right | DevComponents.DotNetBar.eBorderSide.Bottom;
            this.tabControlPanel1.Style.GradientAngle = 90;
            // 
            // imageBox
            // 
            this.imageBox.BackColor = System.Drawing.Color.Transparent;
            this.imageBox.Image = ((System.Drawing.Image)(resources.GetObject("imageBox.Image")));
            this.imageBox.Location = new System.Drawing.Point(16, 16);
            this.imageBox.Name = "imageBox";
            this.imageBox.Size = new System.Drawing.Size(56, 40);
            this.imageBox.TabIndex = 0;
            this.imageBox.TabStop = false;
            // 
            // browseProfileTabItem
            // 
            this.browseProfileTabItem.AttachedControl = this.browseProfileControlPanel;
            this.browseProfileTabItem.Name = "browseProfileTabItem";
            this.browseProfileTabItem.PredefinedColor = DevComponents.DotNetBar.eTabItemColor.Default;
            this.browseProfileTabItem.Text = "Profile";
            // 
            // browseProfileControlPanel
            // 
            this.browseProfileControlPanel.Controls.Add(this.netProfileBrowserCtrl);
            this.browseProfileControlPanel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.browseProfileControlPanel.DockPadding.All = 1;
            this.browseProfileControlPanel.Location = new System.Drawing.Point(0, 26);
            this.browseProfileControlPanel.Name = "browseProfileControlPanel";
            this.browseProfileControlPanel.Size = new System.Drawing.Size(850, 304);
            this.browseProfileControlPanel.Style.BackColor1.Color = System.Drawing.Color.FromArgb(((int)(((byte)(144)))), ((int)(((byte)(156)))), ((int)(((byte)(187)))));
            this.browseProfileControlPanel.Style.BackColor2.Color = System.Drawing.Color.FromArgb(((int)(((byte)(230)))), ((int)(((byte)(233)))), ((int)(((byte)(240)))));
            this.browseProfileControlPanel.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine;
            this.browseProfileControlPanel.Style.BorderColor.Color = System.Drawing.SystemColors.ControlDark;
            this.browseProfileControlPanel.Style.BorderSide = DevComponents.DotNetBar.eBorderSide.Left | DevComponents.DotNetBar.eBorderSide.Right | DevComponents.DotNetBar.eBorderSide.Bottom;
            this.browseProfileControlPanel.Style.GradientAngle = 90;
            this.browseProfileControlPanel.TabIndex = 3;
            this.browseProfileControlPanel.TabItem = this.browseProfileTabItem;
            // 
            // netProfileBrowserCtrl
            // 
            this.netProfileBrowserCtrl.BackColor = System.Drawing.SystemColors.Control;
            this.netProfileBrowserCtrl.ConsiderNCiAsCP = true;
            this.netProfileBrowserCtrl.Cursor = System.Windows.Forms.Cursors.Default;
            this.netProfileBrowserCtrl.Dock = System.Windows.Forms.DockStyle.Fill;
            this.netProfileBrowserCtrl.imageList = null;
            this.netProfileBrowserCtrl.Location = new System.Drawing.Point(1, 1);
            this.netProfileBrowserCtrl.Margin = 5;
            this.netProfileBrowserCtrl.Name = "netProfileBrowserCtrl";
            this.netProfileBrowserCtrl.netProfile = null;
            this.netProfileBrowserCtrl.ShowCPs = true;
            this.netProfileBrowserCtrl.ShowNCI = false;
            this.netProfileBrowserCtrl.ShowNVI = true;
            this.netProfileBrowserCtrl.ShowNVO = true;
            this.netProfileBrowserCtrl.Size = new System.Drawing.Size(848, 302);
            this.netProfileBrowserCtrl.TabIndex = 0;
            this.netProfileBrowserCtrl.TreePerc = 30;
            // 
            // label1
            // 
            this.label1.BackColor = System.Drawing.Color.Transparent;
            this.label1.Font = new System.Drawing.Font("Microsoft Sans Serif", 10F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label1.ForeColor = System.Drawing.Color.White;
            this.label1.Location = new System.Drawing.Point(16, 72);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(200, 23);
            this.label1.TabIndex = 2;
            this.label1.Text = "Generic Device Plug-In";
            // 
            // GenericPlugInMainForm
            // 
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.ClientSize = new System.Drawing.Size(850, 372);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Name = "GenericPlugInMainForm";
            this.Text = "Device: ";
            this.VisibleChanged += new System.EventHandler(this.GenericPlugInMainForm_VisibleChanged);
            this.mainTabPanel1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.tabControl)).EndInit();
            this.tabControl.ResumeLayout(false);
            this.browseProfileControlPanel.ResumeLayout(false);

        }

        #endregion

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        private System.Windows.Forms.PictureBox imageBox;
        private DevComponents.DotNetBar.TabItem browseProfileTabItem;
        private DevComponents.DotNetBar.TabControlPanel browseProfileControlPanel;
        private JALBERIO.PlugIns.LON.Common.NVsViewerControl netProfileBrowserCtrl;
        private System.Windows.Forms.Label label1;
    }
}
