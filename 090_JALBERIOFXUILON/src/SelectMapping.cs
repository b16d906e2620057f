/*
 * Lets the user choose Fast Map or Fixed Map for a device and, on first use with Fixed Map, a
 * template. OnLoad sets the radio buttons from PlugInModeRunning. On first use it lists the device
 * capabilities' standard profiles whose XML files exist in the template directory; otherwise it
 * hides the template group. The radio handlers record the mode in _type and show or hide that
 * group, moving the buttons and resizing the form by the group's height. PlugInModeRunning and
 * GetFileName expose the result.
 */
using System;
using System.IO;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Data;
using JALBERIO.Common.Utilities;
using JALBERIO.Common.Items;
using JALBERIO.Common.Network;
using JALBERIO.Common.Network.LON;
using JALBERIO.FX.Common;
using JALBERIO.FX.Profiles.LON;
using JALBERIO.FX.Profiles;
using JALBERIO.FX.UI.LON.Exception;




namespace JALBERIO.FX.UI.LON
{
    public class SelectMapping : Form
    {
        public SelectMapping(string deviceName, bool isFirstTime, string templateDirectory)
        {
            InitializeComponent();
            this.lbDeviceName.Text = deviceName;
            _isfirstTime = isFirstTime;

            _templateDirectory = templateDirectory;			
        }

        public JALBERIO.FX.Profiles.LON.LONDeviceCaps LONDeviceCapabilities
        {
            set
            {
                this.m_oLONDeviceCaps = value;
            }
        }
        public eLONProfileType PlugInModeRunning
        {
            get
            {
                return _type;
            }
            set
            {
                _type = value;
            }
        }
        /// <summary>
        /// Returns the selected template's XML path, which pLoadTemplate made into a full path, or
        /// an empty string when nothing is selected.
        /// </summary>
        public string GetFileName()
        {
            JALBERIO.FX.Profiles.LON.LONStandardProfile oSelected =
                (JALBERIO.FX.Profiles.LON.LONStandardProfile)this.listTemplate.SelectedItem;
            if (oSelected != null)
            {
                return oSelected.XmlFile;
            }
            else
                return "";
        }

        private void OnLoad(object sender, EventArgs e)
        {
            // Setting Checked here raises the CheckedChanged handlers. On first use with Fast Map,
            // btnFastMap_CheckedChanged has therefore already hidden the template group before the
            // templates load.
            if (_type == eLONProfileType.FastMap)
            {
                this.btnFastMap.Checked = true;
                this.btnFixedMap.Checked = false;
            }
            else
            {
                this.btnFastMap.Checked = false;
                this.btnFixedMap.Checked = true;
            }
            
            if (_isfirstTime)
            {
                // An empty directory stops the load with LONUIException.
                if (_templateDirectory == string.Empty)
                {
                    throw new LONUIException(LONUIException.eLONUIExceptionExceptionType.TemplateDirectoryNotValid);					
                }
                // Adds a trailing backslash when missing, e.g. "Templates" becomes "Templates\".
                if (_templateDirectory.Substring(_templateDirectory.Length - 1) != "\\")
                {
                    _templateDirectory = _templateDirectory + "\\";
                }
                pLoadTemplate(_templateDirectory);
                // OK stays disabled when Fixed Map is chosen but no template file was found, since
                // there is nothing to map to.
                if (this.listTemplate.Items.Count == 0 && btnFixedMap.Checked)
                    this.btnConfirm.Enabled = false;
                else
                    this.btnConfirm.Enabled = true;

            }
            else
            {
                // Later runs skip template choice: the group is hidden and both buttons move up by
                // its height. With the designer's 160-pixel group, Top goes from 315 to 155, and
                // the form shrinks by the same amount.
                this.templateGroup.Visible = false;
                this.btnConfirm.Top -= this.templateGroup.Height;
                this.btnCancel.Top -= this.templateGroup.Height;
                this.Height -= this.templateGroup.Height;
                this.btnConfirm.Enabled = true;                
            }

           
        }

        /// <summary>
        /// Runs whenever the Fast Map button's checked state changes, including from OnLoad. The
        /// group is collapsed only if it is visible, so repeated calls do not move the buttons
        /// twice.
        /// </summary>
        private void btnFastMap_CheckedChanged(object sender, EventArgs e)
        {
            this.btnConfirm.Enabled = true;
            _type = eLONProfileType.FastMap;
            if (this.templateGroup.Visible && _isfirstTime)
            {
                this.templateGroup.Visible = false;
                this.btnConfirm.Top -= this.templateGroup.Height;
                this.btnCancel.Top -= this.templateGroup.Height;
                this.Height -= this.templateGroup.Height;
            }
        }

        /// <summary>
        /// Mirrors the Fast Map handler: on first use it reopens the template group and pushes the
        /// buttons back down by its height. It also disables OK when no template is available.
        /// </summary>
        private void btnFixedMap_CheckedChanged(object sender, EventArgs e)
        {
            if (btnFixedMap.Checked && this.listTemplate.Items.Count == 0 && _isfirstTime)
                this.btnConfirm.Enabled = false;
            else
                this.btnConfirm.Enabled = true;
            this._type = eLONProfileType.FixedMap;
            if (!this.templateGroup.Visible && _isfirstTime)
            {
                this.templateGroup.Visible = true;
                this.btnConfirm.Top += this.templateGroup.Height;
                this.btnCancel.Top += this.templateGroup.Height;
                this.Height += this.templateGroup.Height;
            }
        }
        
        private void btnConfirm_Click(object sender, EventArgs e)
        {
            if (_isfirstTime)
            {
                // On first use, Fixed Map with no selected template leaves the dialog open without
                // any message.
                if (btnFixedMap.Checked && this.listTemplate.SelectedItem != null)
                {

                    DialogResult = DialogResult.OK;
                    this.Close();
                }
                if (btnFastMap.Checked)
                {
                    DialogResult = DialogResult.OK;
                    this.Close();
                }
            }
            else
            {
                DialogResult = DialogResult.OK;
                this.Close();
            }
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            DialogResult = DialogResult.Cancel;
            this.Close();
        }

        private void pLoadTemplate(string templateDirectory)
        {
            string sPath;
            // LONDeviceCapabilities must be set before this runs, since the loop reads its
            // standard profiles through ILONDeviceCaps.
            foreach (JALBERIO.FX.Profiles.LON.LONStandardProfile file in ((JALBERIO.Common.Network.LON.ILONDeviceCaps)this.m_oLONDeviceCaps).StandardProfiles)
            {
                //Items are added to the listbox only if relevant files 
                //are found in folder templatesDirectory
                sPath = Path.Combine(templateDirectory, file.XmlFile);
                if (System.IO.File.Exists(sPath))
                {
                    // Stores the full path back in the profile object; this is the path
                    // GetFileName later returns.
                    file.XmlFile = sPath;
                    listTemplate.Items.Add(file);
                }
            }
            // Preselecting the first entry gives GetFileName a value without user action.
            if (listTemplate.Items.Count > 0)
                this.listTemplate.SelectedIndex = 0;
        }

        private void OnChangeSelectionTemplate(object sender, EventArgs e)
        {
            
        }

        private System.ComponentModel.IContainer components = null;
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(JALBERIO.FX.UI.LON.SelectMapping));
            System.Windows.Forms.Label label2;
            System.Windows.Forms.Label label1;
            System.Windows.Forms.Label label4;
            this.btnFastMap = new System.Windows.Forms.RadioButton();
            this.btnCancel = new System.Windows.Forms.Button();
            this.lbDeviceName = new System.Windows.Forms.Label();
            this.btnConfirm = new System.Windows.Forms.Button();
            this.btnFixedMap = new System.Windows.Forms.RadioButton();
            this.listTemplate = new System.Windows.Forms.ComboBox();
            this.templateGroup = new System.Windows.Forms.GroupBox();
            this.txtDescription = new System.Windows.Forms.TextBox();
            label2 = new System.Windows.Forms.Label();
            label1 = new System.Windows.Forms.Label();
            label4 = new System.Windows.Forms.Label();
            this.templateGroup.SuspendLayout();
            this.SuspendLayout();
            // 
            // label2
            // 
            label2.Location = new System.Drawing.Point(10, 5);
            label2.Name = "label1";
            label2.Size = new System.Drawing.Size(145, 20);
            label2.TabIndex = 0;
            label2.Text = "Welcome to LON Plug-in for ";
            label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // label4
            // 
            label4.Location = new System.Drawing.Point(10, 25);
            label4.Name = "label4";
            label4.Size = new System.Drawing.Size(475, 80);
            label4.TabIndex = 2;
            label4.Text = resources.GetString("label4.Text");
            // 
            // label1
            // 
            label1.Location = new System.Drawing.Point(15, 45);
            label1.Name = "label2";
            label1.Size = new System.Drawing.Size(250, 15);
            label1.TabIndex = 1;
            label1.Text = "Template description";
            // 
            // btnFastMap
            // 
            this.btnFastMap.Location = new System.Drawing.Point(25, 105);
            this.btnFastMap.Name = "btnFastMap";
            this.btnFastMap.Size = new System.Drawing.Size(350, 20);
            this.btnFastMap.TabIndex = 3;
            this.btnFastMap.TabStop = true;
            this.btnFastMap.Text = "Fast Map: Map App. Points automatically to a new LON Profile";
            this.btnFastMap.CheckedChanged += new System.EventHandler(this.btnFastMap_CheckedChanged);
            // 
            // btnCancel
            // 
            this.btnCancel.Location = new System.Drawing.Point(410, 315);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(75, 25);
            this.btnCancel.TabIndex = 9;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // lbDeviceName
            // 
            this.lbDeviceName.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lbDeviceName.ForeColor = System.Drawing.SystemColors.ActiveCaption;
            this.lbDeviceName.Location = new System.Drawing.Point(160, 5);
            this.lbDeviceName.Name = "lbDeviceName";
            this.lbDeviceName.Size = new System.Drawing.Size(245, 20);
            this.lbDeviceName.TabIndex = 1;
            this.lbDeviceName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // btnConfirm
            // 
            this.btnConfirm.Location = new System.Drawing.Point(330, 315);
            this.btnConfirm.Name = "btnConfirm";
            this.btnConfirm.Size = new System.Drawing.Size(75, 25);
            this.btnConfirm.TabIndex = 8;
            this.btnConfirm.Text = "OK";
            this.btnConfirm.Click += new System.EventHandler(this.btnConfirm_Click);
            // 
            // btnFixedMap
            // 
            this.btnFixedMap.Location = new System.Drawing.Point(25, 125);
            this.btnFixedMap.Name = "btnFixedMap";
            this.btnFixedMap.Size = new System.Drawing.Size(350, 20);
            this.btnFixedMap.TabIndex = 4;
            this.btnFixedMap.TabStop = true;
            this.btnFixedMap.Text = "Fixed Map: Map App. Points to an existing LON Profile";
            this.btnFixedMap.UseVisualStyleBackColor = true;
            this.btnFixedMap.CheckedChanged += new System.EventHandler(this.btnFixedMap_CheckedChanged);
            // 
            // listTemplate
            // 
            this.listTemplate.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.listTemplate.FormattingEnabled = true;
            this.listTemplate.Location = new System.Drawing.Point(15, 20);
            this.listTemplate.Name = "listTemplate";
            this.listTemplate.Size = new System.Drawing.Size(450, 21);
            this.listTemplate.TabIndex = 0;
            this.listTemplate.SelectedIndexChanged += new System.EventHandler(this.OnChangeSelectionTemplate);
            // 
            // templateGroup
            // 
            this.templateGroup.Controls.Add(this.txtDescription);
            this.templateGroup.Controls.Add(label1);
            this.templateGroup.Controls.Add(this.listTemplate);
            this.templateGroup.Location = new System.Drawing.Point(10, 150);
            this.templateGroup.Name = "templateGroup";
            this.templateGroup.Size = new System.Drawing.Size(475, 160);
            this.templateGroup.TabIndex = 7;
            this.templateGroup.TabStop = false;
            this.templateGroup.Text = " Template selection";
            // 
            // txtDescription
            // 
            this.txtDescription.Location = new System.Drawing.Point(15, 65);
            this.txtDescription.Multiline = true;
            this.txtDescription.Name = "txtDescription";
            this.txtDescription.ReadOnly = true;
            this.txtDescription.Size = new System.Drawing.Size(450, 85);
            this.txtDescription.TabIndex = 2;
            this.txtDescription.TabStop = false;
            // 
            // SelectMapping
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            this.ClientSize = new System.Drawing.Size(494, 350);
            this.Controls.Add(this.templateGroup);
            this.Controls.Add(this.btnFixedMap);
            this.Controls.Add(this.btnConfirm);
            this.Controls.Add(label2);
            this.Controls.Add(this.lbDeviceName);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(label4);
            this.Controls.Add(this.btnFastMap);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "SelectMapping";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "LON Protocol - Select mapping mechanism";
            this.Load += new System.EventHandler(this.OnLoad);
            this.templateGroup.ResumeLayout(false);
            this.templateGroup.PerformLayout();
            this.ResumeLayout(false);

        }

        private const string FILTER_FILENAME = "*.XML";

        private const string PROFILE_SHORTDESCRIPTION =
            "LONProfile/Header/ShortDescription";
        private const string PROFILE_DESCRIPTION =
            "LONProfile/Header/Description";
        private const string PROFILE_DEVICEITEMS = "LONProfile/DeviceItems";
        
        private System.Windows.Forms.RadioButton btnFastMap;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.Label lbDeviceName;
        private System.Windows.Forms.Button btnConfirm;
        private System.Windows.Forms.RadioButton btnFixedMap;
        private System.Windows.Forms.ComboBox listTemplate;
        private System.Windows.Forms.TextBox txtDescription;
        private System.Windows.Forms.GroupBox templateGroup;
        private JALBERIO.FX.Profiles.LON.LONDeviceCaps m_oLONDeviceCaps = null;
        /// <summary>
        /// Holds the chosen mapping mode. It is set from PlugInModeRunning before load and
        /// rewritten by the radio-button handlers.
        /// </summary>
        private JALBERIO.Common.Network.LON.eLONProfileType _type;
        string _templateDirectory = string.Empty;
        /// <summary>
        /// Selects between template choice on load and the collapsed layout.
        /// </summary>
        bool _isfirstTime = true;
    }
}
