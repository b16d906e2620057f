using System.Windows.Forms;

using DevComponents.DotNetBar;

using JALBERIO.UI.UserControls.TableDataGridView;

namespace JALBERIO.FX.UI.BACnet
{
    partial class BACnetFrmMain : Form
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;
        private PictureBox picBackgrnd1;
        private PictureBox picBackgrnd2;
        private PictureBox picBackgrnd3;
        private PanelEx pnlBackgrnd;
        private Bar mnubrBACnet;
        private ButtonItem mnuSettings;
        private ButtonItem mnuUoM;
        private ButtonItem mnuFastMap;
        private ButtonItem mnuMapSwPoints;
        private ButtonItem mnuMapHwPoints;
        private ButtonItem mnuMapEvents;
        private ButtonItem mnuMapSchedulers;
        private ButtonItem mnuMapCalendar;
        private ButtonItem mnuSI;
        private ButtonItem mnuUS;
        private ButtonItem mnuMapSchedule;
        private Button btnCancel;
        private Button btnApply;
        private Button btnOk;
        private SplitContainer splitMain;
        private JALBERIOGrid grdBACnetProfile;
        private JALBERIOGrid grdBACnetProperties;
        private ButtonItem mnuFile;
        private ButtonItem mnuDocumentation;
        private Bar stsBar;
        private LabelItem lblStsBar;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.picBackgrnd1 = new System.Windows.Forms.PictureBox();
            this.picBackgrnd2 = new System.Windows.Forms.PictureBox();
            this.picBackgrnd3 = new System.Windows.Forms.PictureBox();
            this.pnlBackgrnd = new DevComponents.DotNetBar.PanelEx();
            this.stsBar = new DevComponents.DotNetBar.Bar();
            this.lblStsBar = new DevComponents.DotNetBar.LabelItem();
            this.btnCancel = new System.Windows.Forms.Button();
            this.btnApply = new System.Windows.Forms.Button();
            this.btnOk = new System.Windows.Forms.Button();
            this.splitMain = new System.Windows.Forms.SplitContainer();
            this.grdBACnetProfile = new JALBERIO.UI.UserControls.TableDataGridView.JALBERIOGrid();
            this.grdBACnetProperties = new JALBERIO.UI.UserControls.TableDataGridView.JALBERIOGrid();
            this.mnubrBACnet = new DevComponents.DotNetBar.Bar();
            this.mnuFile = new DevComponents.DotNetBar.ButtonItem();
            this.mnuDocumentation = new DevComponents.DotNetBar.ButtonItem();
            this.mnuFastMap = new DevComponents.DotNetBar.ButtonItem();
            this.mnuMapSwPoints = new DevComponents.DotNetBar.ButtonItem();
            this.mnuMapHwPoints = new DevComponents.DotNetBar.ButtonItem();
            this.mnuMapEvents = new DevComponents.DotNetBar.ButtonItem();
            this.mnuMapSchedulers = new DevComponents.DotNetBar.ButtonItem();
            this.mnuMapCalendar = new DevComponents.DotNetBar.ButtonItem();
            this.mnuMapSchedule = new DevComponents.DotNetBar.ButtonItem();
            this.mnuSettings = new DevComponents.DotNetBar.ButtonItem();
            this.mnuUoM = new DevComponents.DotNetBar.ButtonItem();
            this.mnuSI = new DevComponents.DotNetBar.ButtonItem();
            this.mnuUS = new DevComponents.DotNetBar.ButtonItem();
            ((System.ComponentModel.ISupportInitialize)(this.picBackgrnd1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.picBackgrnd2)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.picBackgrnd3)).BeginInit();
            this.pnlBackgrnd.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.stsBar)).BeginInit();
            this.splitMain.Panel1.SuspendLayout();
            this.splitMain.Panel2.SuspendLayout();
            this.splitMain.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.mnubrBACnet)).BeginInit();
            this.SuspendLayout();
            // 
            // picBackgrnd1
            // 
            this.picBackgrnd1.Image = global::JALBERIO.FX.UI.BACnet.Properties.Resources._01_Logo;
            this.picBackgrnd1.Location = new System.Drawing.Point(0, 0);
            this.picBackgrnd1.Name = "picBackgrnd1";
            this.picBackgrnd1.Size = new System.Drawing.Size(210, 75);
            this.picBackgrnd1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.picBackgrnd1.TabIndex = 7;
            this.picBackgrnd1.TabStop = false;
            // 
            // picBackgrnd2
            // 
            this.picBackgrnd2.Anchor = ((AnchorStyles)((AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right)));
            this.picBackgrnd2.Image = global::JALBERIO.FX.UI.BACnet.Properties.Resources._02_ResizableArea;
            this.picBackgrnd2.Location = new System.Drawing.Point(208, 0);
            this.picBackgrnd2.MinimumSize = new System.Drawing.Size(30, 75);
            this.picBackgrnd2.Name = "picBackgrnd2";
            this.picBackgrnd2.Size = new System.Drawing.Size(229, 75);
            this.picBackgrnd2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.picBackgrnd2.TabIndex = 8;
            this.picBackgrnd2.TabStop = false;
            // 
            // picBackgrnd3
            // 
            this.picBackgrnd3.Anchor = ((AnchorStyles)((AnchorStyles.Top | AnchorStyles.Right)));
            this.picBackgrnd3.Image = global::JALBERIO.FX.UI.BACnet.Properties.Resources._03_ToolName;
            this.picBackgrnd3.Location = new System.Drawing.Point(435, 0);
            this.picBackgrnd3.Name = "picBackgrnd3";
            this.picBackgrnd3.Size = new System.Drawing.Size(310, 75);
            this.picBackgrnd3.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.picBackgrnd3.TabIndex = 9;
            this.picBackgrnd3.TabStop = false;
            // 
            // pnlBackgrnd
            // 
            this.pnlBackgrnd.CanvasColor = System.Drawing.SystemColors.Control;
            this.pnlBackgrnd.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.VS2005;
            this.pnlBackgrnd.Controls.Add(this.stsBar);
            this.pnlBackgrnd.Controls.Add(this.btnCancel);
            this.pnlBackgrnd.Controls.Add(this.btnApply);
            this.pnlBackgrnd.Controls.Add(this.btnOk);
            this.pnlBackgrnd.Controls.Add(this.splitMain);
            this.pnlBackgrnd.Controls.Add(this.mnubrBACnet);
            this.pnlBackgrnd.Controls.Add(this.picBackgrnd3);
            this.pnlBackgrnd.Controls.Add(this.picBackgrnd2);
            this.pnlBackgrnd.Controls.Add(this.picBackgrnd1);
            this.pnlBackgrnd.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlBackgrnd.Location = new System.Drawing.Point(0, 0);
            this.pnlBackgrnd.Name = "pnlBackgrnd";
            this.pnlBackgrnd.Size = new System.Drawing.Size(745, 707);
            this.pnlBackgrnd.Style.Alignment = System.Drawing.StringAlignment.Center;
            this.pnlBackgrnd.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground;
            this.pnlBackgrnd.Style.BackColor2.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2;
            this.pnlBackgrnd.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine;
            this.pnlBackgrnd.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
            this.pnlBackgrnd.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText;
            this.pnlBackgrnd.Style.GradientAngle = 90;
            this.pnlBackgrnd.TabIndex = 10;
            // 
            // stsBar
            // 
            this.stsBar.AccessibleDescription = "DotNetBar Bar (stsBar)";
            this.stsBar.AccessibleName = "DotNetBar Bar";
            this.stsBar.AccessibleRole = System.Windows.Forms.AccessibleRole.StatusBar;
            this.stsBar.BackgroundImageAlpha = ((byte)(255));
            this.stsBar.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.stsBar.DockedBorderStyle = DevComponents.DotNetBar.eBorderType.RaisedInner;
            this.stsBar.DockSide = DevComponents.DotNetBar.eDockSide.Document;
            this.stsBar.Font = new System.Drawing.Font("Verdana", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.stsBar.GrabHandleStyle = DevComponents.DotNetBar.eGrabHandleStyle.Caption;
            this.stsBar.Items.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.lblStsBar});
            this.stsBar.Location = new System.Drawing.Point(0, 688);
            this.stsBar.Name = "stsBar";
            this.stsBar.Size = new System.Drawing.Size(745, 19);
            this.stsBar.Stretch = true;
            this.stsBar.Style = DevComponents.DotNetBar.eDotNetBarStyle.VS2005;
            this.stsBar.TabIndex = 17;
            this.stsBar.TabStop = false;
            this.stsBar.Text = "statusBar";
            // 
            // lblStsBar
            // 
            this.lblStsBar.BackColor = System.Drawing.Color.Empty;
            this.lblStsBar.BorderType = DevComponents.DotNetBar.eBorderType.None;
            this.lblStsBar.DividerStyle = false;
            this.lblStsBar.Font = new System.Drawing.Font("Verdana", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblStsBar.ForeColor = System.Drawing.SystemColors.ControlText;
            this.lblStsBar.Name = "lblStsBar";
            this.lblStsBar.PaddingBottom = 0;
            this.lblStsBar.PaddingLeft = 0;
            this.lblStsBar.PaddingRight = 0;
            this.lblStsBar.PaddingTop = 0;
            this.lblStsBar.SingleLineColor = System.Drawing.Color.FromArgb(((int)(((byte)(48)))), ((int)(((byte)(51)))), ((int)(((byte)(66)))));
            this.lblStsBar.Stretch = true;
            this.lblStsBar.TextAlignment = System.Drawing.StringAlignment.Near;
            this.lblStsBar.TextLineAlignment = System.Drawing.StringAlignment.Center;
            // 
            // btnCancel
            // 
            this.btnCancel.Anchor = ((AnchorStyles)(((AnchorStyles.Bottom | AnchorStyles.Right))));
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Location = new System.Drawing.Point(560, 661);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(87, 23);
            this.btnCancel.TabIndex = 14;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.UseVisualStyleBackColor = true;
            // 
            // btnApply
            // 
            this.btnApply.Anchor = ((AnchorStyles)(((AnchorStyles.Bottom | AnchorStyles.Right))));
            this.btnApply.Enabled = false;
            this.btnApply.Location = new System.Drawing.Point(655, 661);
            this.btnApply.Name = "btnApply";
            this.btnApply.Size = new System.Drawing.Size(87, 23);
            this.btnApply.TabIndex = 16;
            this.btnApply.Text = "Apply";
            this.btnApply.UseVisualStyleBackColor = true;
            // 
            // btnOk
            // 
            this.btnOk.Anchor = ((AnchorStyles)(((AnchorStyles.Bottom | AnchorStyles.Right))));
            this.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btnOk.Location = new System.Drawing.Point(466, 661);
            this.btnOk.Name = "btnOk";
            this.btnOk.Size = new System.Drawing.Size(87, 23);
            this.btnOk.TabIndex = 15;
            this.btnOk.Text = "OK";
            this.btnOk.UseVisualStyleBackColor = true;
            // 
            // splitMain
            // 
            this.splitMain.Anchor = ((AnchorStyles)(((((AnchorStyles.Top | AnchorStyles.Bottom)
                        | AnchorStyles.Left)
                        | AnchorStyles.Right))));
            this.splitMain.IsSplitterFixed = true;
            this.splitMain.Location = new System.Drawing.Point(3, 122);
            this.splitMain.Name = "splitMain";
            // 
            // splitMain.Panel1
            // 
            this.splitMain.Panel1.Controls.Add(this.grdBACnetProfile);
            // 
            // splitMain.Panel2
            // 
            this.splitMain.Panel2.Controls.Add(this.grdBACnetProperties);
            this.splitMain.Size = new System.Drawing.Size(739, 534);
            this.splitMain.SplitterDistance = 290;
            this.splitMain.SplitterWidth = 2;
            this.splitMain.TabIndex = 13;
            // 
            // grdBACnetProfile
            // 
            this.grdBACnetProfile.AutoValidate = System.Windows.Forms.AutoValidate.EnableAllowFocusChange;
            this.grdBACnetProfile.CurrentCell = null;
            this.grdBACnetProfile.Dock = System.Windows.Forms.DockStyle.Fill;
            this.grdBACnetProfile.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter;
            this.grdBACnetProfile.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.grdBACnetProfile.Location = new System.Drawing.Point(0, 0);
            this.grdBACnetProfile.MultiSelect = false;
            this.grdBACnetProfile.Name = "grdBACnetProfile";
            this.grdBACnetProfile.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect;
            this.grdBACnetProfile.Size = new System.Drawing.Size(290, 534);
            this.grdBACnetProfile.TabIndex = 19;
            this.grdBACnetProfile.ValidateOnLostFocus = false;
            // 
            // grdBACnetProperties
            // 
            this.grdBACnetProperties.AutoValidate = System.Windows.Forms.AutoValidate.EnableAllowFocusChange;
            this.grdBACnetProperties.CurrentCell = null;
            this.grdBACnetProperties.Dock = System.Windows.Forms.DockStyle.Fill;
            this.grdBACnetProperties.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter;
            this.grdBACnetProperties.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.grdBACnetProperties.Location = new System.Drawing.Point(0, 0);
            this.grdBACnetProperties.MultiSelect = false;
            this.grdBACnetProperties.Name = "grdBACnetProperties";
            this.grdBACnetProperties.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect;
            this.grdBACnetProperties.Size = new System.Drawing.Size(447, 534);
            this.grdBACnetProperties.TabIndex = 18;
            this.grdBACnetProperties.ValidateOnLostFocus = false;
            // 
            // mnubrBACnet
            // 
            this.mnubrBACnet.AccessibleDescription = "DotNetBar Bar (mnubrBACnet)";
            this.mnubrBACnet.AccessibleName = "DotNetBar Bar";
            this.mnubrBACnet.AccessibleRole = System.Windows.Forms.AccessibleRole.MenuBar;
            this.mnubrBACnet.Anchor = ((AnchorStyles)(((AnchorStyles.Top | AnchorStyles.Left)
                        | AnchorStyles.Right)));
            this.mnubrBACnet.BackgroundImageAlpha = ((byte)(255));
            this.mnubrBACnet.DockSide = DevComponents.DotNetBar.eDockSide.Document;
            this.mnubrBACnet.Font = new System.Drawing.Font("Verdana", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.mnubrBACnet.GrabHandleStyle = DevComponents.DotNetBar.eGrabHandleStyle.ResizeHandle;
            this.mnubrBACnet.Items.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.mnuFile,
            this.mnuFastMap,
            this.mnuSettings});
            this.mnubrBACnet.Location = new System.Drawing.Point(0, 75);
            this.mnubrBACnet.MenuBar = true;
            this.mnubrBACnet.Name = "mnubrBACnet";
            this.mnubrBACnet.Size = new System.Drawing.Size(745, 24);
            this.mnubrBACnet.Style = DevComponents.DotNetBar.eDotNetBarStyle.VS2005;
            this.mnubrBACnet.TabIndex = 10;
            this.mnubrBACnet.TabStop = false;
            this.mnubrBACnet.Text = "brBACnet";
            // 
            // mnuFile
            // 
            this.mnuFile.Name = "mnuFile";
            this.mnuFile.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.mnuDocumentation});
            this.mnuFile.Text = "File";
            // 
            // mnuDocumentation
            // 
            this.mnuDocumentation.Name = "mnuDocumentation";
            this.mnuDocumentation.Text = "Generate documentation...";
            // 
            // mnuFastMap
            // 
            this.mnuFastMap.Name = "mnuFastMap";
            this.mnuFastMap.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.mnuMapSwPoints,
            this.mnuMapHwPoints,
            this.mnuMapEvents,
            this.mnuMapSchedulers});
            this.mnuFastMap.Text = "Fast map";
            // 
            // mnuMapSwPoints
            // 
            this.mnuMapSwPoints.Enabled = false;
            this.mnuMapSwPoints.Name = "mnuMapSwPoints";
            this.mnuMapSwPoints.Text = "Software points";
            // 
            // mnuMapHwPoints
            // 
            this.mnuMapHwPoints.Name = "mnuMapHwPoints";
            this.mnuMapHwPoints.Text = "Hardware points";
            // 
            // mnuMapEvents
            // 
            this.mnuMapEvents.Name = "mnuMapEvents";
            this.mnuMapEvents.Text = "Events";
            // 
            // mnuMapSchedulers
            // 
            this.mnuMapSchedulers.Name = "mnuMapSchedulers";
            this.mnuMapSchedulers.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.mnuMapCalendar,
            this.mnuMapSchedule});
            this.mnuMapSchedulers.Text = "Schedulers";
            // 
            // mnuMapCalendar
            // 
            this.mnuMapCalendar.Name = "mnuMapCalendar";
            this.mnuMapCalendar.Text = "Calendar";
            // 
            // mnuMapSchedule
            // 
            this.mnuMapSchedule.Name = "mnuMapSchedule";
            this.mnuMapSchedule.Text = "Schedule";
            // 
            // mnuSettings
            // 
            this.mnuSettings.Name = "mnuSettings";
            this.mnuSettings.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.mnuUoM});
            this.mnuSettings.Text = "Settings";
            // 
            // mnuUoM
            // 
            this.mnuUoM.Name = "mnuUoM";
            this.mnuUoM.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.mnuSI,
            this.mnuUS});
            this.mnuUoM.Text = "Unit Of Measure";
            // 
            // mnuSI
            // 
            this.mnuSI.Name = "mnuSI";
            this.mnuSI.Text = "SI";
            // 
            // mnuUS
            // 
            this.mnuUS.Name = "mnuUS";
            this.mnuUS.Text = "US";
            // 
            // BACnetFrmMain
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            this.ClientSize = new System.Drawing.Size(745, 707);
            this.Controls.Add(this.pnlBackgrnd);
            this.DoubleBuffered = true;
            this.Font = new System.Drawing.Font("Verdana", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.MinimizeBox = false;
            this.MinimumSize = new System.Drawing.Size(753, 706);
            this.Name = "BACnetFrmMain";
            this.ShowInTaskbar = false;
            this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "BACnet PlugIn";
            ((System.ComponentModel.ISupportInitialize)(this.picBackgrnd1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.picBackgrnd2)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.picBackgrnd3)).EndInit();
            this.pnlBackgrnd.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.stsBar)).EndInit();
            this.splitMain.Panel1.ResumeLayout(false);
            this.splitMain.Panel2.ResumeLayout(false);
            this.splitMain.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.mnubrBACnet)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion
    }
}
