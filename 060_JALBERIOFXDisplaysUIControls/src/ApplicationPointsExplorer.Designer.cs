namespace JALBERIO.FX.Displays.UI.Controls
{
    partial class ApplicationPointsExplorer
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ApplicationPointsExplorer));
            this.tvMain = new System.Windows.Forms.TreeView();
            this.ilMain = new System.Windows.Forms.ImageList(this.components);
            this.SuspendLayout();
            // 
            // tvMain
            // 
            this.tvMain.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tvMain.ImageIndex = 0;
            this.tvMain.ImageList = this.ilMain;
            this.tvMain.Location = new System.Drawing.Point(0, 0);
            this.tvMain.Name = "tvMain";
            this.tvMain.SelectedImageIndex = 0;
            this.tvMain.Size = new System.Drawing.Size(186, 188);
            this.tvMain.TabIndex = 0;
            this.tvMain.AfterCheck += new System.Windows.Forms.TreeViewEventHandler(this.tvMain_AfterCheck);
            this.tvMain.DrawNode += new System.Windows.Forms.DrawTreeNodeEventHandler(this.tvMain_DrawNode);
            this.tvMain.AfterSelect += new System.Windows.Forms.TreeViewEventHandler(this.tvMain_AfterSelect);
            // 
            // ilMain
            // 
            this.ilMain.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("ilMain.ImageStream")));
            this.ilMain.TransparentColor = System.Drawing.Color.Transparent;
            this.ilMain.Images.SetKeyName(0, "applications.ico");
            this.ilMain.Images.SetKeyName(1, "img_NativeObject.gif");
            this.ilMain.Images.SetKeyName(2, "img_in.gif");
            this.ilMain.Images.SetKeyName(3, "img_out.gif");
            this.ilMain.Images.SetKeyName(4, "img_cp.gif");
            this.ilMain.Images.SetKeyName(5, "img_OutputField.gif");
            this.ilMain.Images.SetKeyName(6, "img_PermanentField.gif");
            this.ilMain.Images.SetKeyName(7, "img_VolatileField.gif");
            this.ilMain.Images.SetKeyName(8, "folder.ico");
            this.ilMain.Images.SetKeyName(9, "img_FxDevice.gif");
            // 
            // ApplicationPointsExplorer
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.tvMain);
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.Name = "ApplicationPointsExplorer";
            this.Size = new System.Drawing.Size(186, 188);
            this.ResumeLayout(false);
        }

        #endregion

        private System.Windows.Forms.TreeView tvMain;
        private System.Windows.Forms.ImageList ilMain;
    }
}
