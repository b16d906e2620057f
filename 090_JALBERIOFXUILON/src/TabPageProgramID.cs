/*
 * Shows and edits the program ID of a LON profile on one tab. The constructor builds the controls
 * and fills the manufacturer, device class, usage and transceiver combo boxes from the embedded
 * SPID XML resource. Load then copies the profile's program ID into those controls and, for an
 * active profile, locks the editing controls. Each change handler writes one edited field back
 * into the profile's program ID, cast to LONProgramID, and redisplays it in the ProgramIdControl.
 * Profile must be set before Load, and the handlers change nothing while Profile or its ProgramID
 * is null.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Xml;
using JALBERIO.Common.Network.LON;
using JALBERIO.FX.UI.LON.Control;
using JALBERIO.FX.Profiles.LON;

namespace JALBERIO.FX.UI.LON
{
    public class TabPageProgramID : TabPageExt
    {
        private RadioButton btnDevelopMentOrPrototype;
        private RadioButton btnLonMarkCertified;
        private NumericUpDown txtModelNumber;
        private ComboBoxExt cbTransceiverType;
        private ComboBoxExt cbUsage;
        private ComboBoxExt cbDeviceManufacturer;
        private ComboBoxExt cbDeviceClass;
        private ProgramIdControl programID;

        public TabPageProgramID()
        {
            if (!DesignMode)
            {
                pInitializeComponent();
                pLoadProgramIDData();
            }
        }

        /// <summary>
        /// Does nothing when Profile is null. The transceiver type is locked for every profile, and
        /// the other inputs are locked only for an active one. The display control is refreshed
        /// first, then each input is set from the same program ID.
        /// </summary>
        public override void Load()
        {
            if (Profile != null)
            {
                if (Profile.Type == eLONProfileType.ACTIVE)
                {
                    btnDevelopMentOrPrototype.Enabled = false;
                    btnLonMarkCertified.Enabled = false;
                    cbDeviceManufacturer.Enabled = false;
                    cbUsage.Enabled = false;
                    cbDeviceClass.Enabled = false;
                    this.txtModelNumber.ReadOnly = true;
                    this.txtModelNumber.Enabled = false;
                    this.txtModelNumber.BackColor = this.BackColor;
                }
                cbTransceiverType.Enabled = false;

                if (Profile.ProgramID != null)
                {
                    programID.SetProgramID(Profile.ProgramID);

                    byte[] deviceClass = Profile.ProgramID.DeviceClass;
                    // Builds the key text for the device class, for example bytes {3, 5} give "3"
                    // + "." + "05" = "3.05", the same dotted form that SelectedChangedDeviceClass
                    // splits apart.
                    string strDeviceClass = deviceClass[0].ToString("#") + "." + deviceClass[1].ToString("0#");

                    // A Standard format checks the LonMark certified button, and any other format
                    // checks development/prototype.
                    if (Profile.ProgramID.Format == eSPIDFormat.Standard)
                    {
                        btnDevelopMentOrPrototype.Checked = false;
                        btnLonMarkCertified.Checked = true;
                    }
                    else
                    {
                        btnDevelopMentOrPrototype.Checked = true;
                        btnLonMarkCertified.Checked = false;
                    }

                    // Each selection is made with a new ComboBoxItem holding only the key text and
                    // an empty description.
                    cbDeviceManufacturer.SelectedItem = new ComboBoxItem(System.Convert.ToString(Profile.ProgramID.Manufacturer), "");
                    cbDeviceClass.SelectedItem = new ComboBoxItem(strDeviceClass, "");
                    cbUsage.SelectedItem = new ComboBoxItem(System.Convert.ToString(Profile.ProgramID.Usage), "");
                    cbTransceiverType.SelectedItem = new ComboBoxItem(Profile.ProgramID.ChannelType.ToString("#"), "");
                    // The spinner's Maximum is 255 and NumericUpDown throws
                    // ArgumentOutOfRangeException for a value above it. Changing the value raises
                    // ValueChanged, which writes the model number back into the program ID.
                    txtModelNumber.Value = System.Convert.ToInt16(Profile.ProgramID.ModelNumber);
                }
            }
        }

        #region Private Method
        /// <summary>
        /// Stacks the group boxes in one column at x = 10 and puts the program ID display at (470,
        /// 10). Layout is suspended on every container until all properties are set.
        /// BeginInit/EndInit on the spinner lets Maximum and Value be set in any order. The change
        /// handlers are attached here, so they also fire when pLoadProgramIDData makes its first
        /// selections.
        /// </summary>
        private void pInitializeComponent()
        {
            // initialize
            GroupBox groupFormat = new GroupBox();
            GroupBox groupModelNumber = new GroupBox();
            GroupBox groupUsage = new GroupBox();
            GroupBox groupTransceiverType = new GroupBox();
            GroupBox groupDeviceClass = new GroupBox();
            GroupBox groupManufacturer = new GroupBox();

            this.btnDevelopMentOrPrototype = new RadioButton();
            this.btnLonMarkCertified = new RadioButton();
            this.txtModelNumber = new NumericUpDown();
            this.cbTransceiverType = new ComboBoxExt();
            this.cbUsage = new ComboBoxExt();
            this.cbDeviceManufacturer = new ComboBoxExt();
            this.cbDeviceClass = new ComboBoxExt();
            this.programID = new ProgramIdControl();

            this.SuspendLayout();
            groupFormat.SuspendLayout();
            groupModelNumber.SuspendLayout();
            this.txtModelNumber.BeginInit();
            groupTransceiverType.SuspendLayout();
            groupUsage.SuspendLayout();
            groupManufacturer.SuspendLayout();
            groupDeviceClass.SuspendLayout();

            // groupDeviceClass
            groupDeviceClass.Controls.Add(cbDeviceClass);
            groupDeviceClass.Location = new Point(10, 130);
            groupDeviceClass.Name = "groupDeviceClass";
            groupDeviceClass.Size = new Size(285, 50);
            groupDeviceClass.TabIndex = 13;
            groupDeviceClass.TabStop = false;
            groupDeviceClass.Text = "Device class";

            // cbDeviceClass
            cbDeviceClass.DropDownStyle = ComboBoxStyle.DropDownList;
            cbDeviceClass.FormattingEnabled = true;
            cbDeviceClass.Location = new Point(15, 20);
            cbDeviceClass.Name = "cbDeviceClass";
            cbDeviceClass.SelectedItem = null;
            cbDeviceClass.Size = new Size(250, 21);
            cbDeviceClass.TabIndex = 5;
            cbDeviceClass.SelectedIndexChanged += new EventHandler(SelectedChangedDeviceClass);            

            // groupManufacturer
            groupManufacturer.Controls.Add(cbDeviceManufacturer);
            groupManufacturer.Location = new Point(10, 75);
            groupManufacturer.Name = "groupManufacturer";
            groupManufacturer.Size = new Size(285, 50);
            groupManufacturer.TabIndex = 12;
            groupManufacturer.TabStop = false;
            groupManufacturer.Text = "Manufacturer";

            // cbManufacturer
            cbDeviceManufacturer.DropDownStyle = ComboBoxStyle.DropDownList;
            cbDeviceManufacturer.FormattingEnabled = true;
            cbDeviceManufacturer.Location = new Point(15, 20);
            cbDeviceManufacturer.Name = "cbDeviceManufacturer";
            cbDeviceManufacturer.SelectedItem = null;
            cbDeviceManufacturer.Size = new Size(250, 21);
            cbDeviceManufacturer.TabIndex = 3;
            cbDeviceManufacturer.SelectedIndexChanged += new EventHandler(SelectedChangedDeviceManufacturer);

            // groupTransceiverType
            groupTransceiverType.Controls.Add(cbTransceiverType);
            groupTransceiverType.Location = new Point(10, 240);
            groupTransceiverType.Name = "groupTransceiverType";
            groupTransceiverType.Size = new Size(285, 50);
            groupTransceiverType.TabIndex = 15;
            groupTransceiverType.TabStop = false;
            groupTransceiverType.Text = "Transceiver type";

            // groupFormat
            groupFormat.BackColor = this.BackColor;
            groupFormat.Controls.Add(this.btnDevelopMentOrPrototype);
            groupFormat.Controls.Add(this.btnLonMarkCertified);
            groupFormat.ForeColor = Color.Black;
            groupFormat.Location = new Point(10, 10);
            groupFormat.Name = "groupFormat";
            groupFormat.Size = new Size(285, 60);
            groupFormat.TabIndex = 0;
            groupFormat.TabStop = false;
            groupFormat.Text = "Format";

            // groupModelNumber
            groupModelNumber.Controls.Add(this.txtModelNumber);
            groupModelNumber.Location = new Point(10, 295);
            groupModelNumber.Name = "groupModelNumber";
            groupModelNumber.Size = new Size(285, 50);
            groupModelNumber.TabIndex = 16;
            groupModelNumber.TabStop = false;
            groupModelNumber.Text = "Model number";

            // groupUsage
            groupUsage.Controls.Add(this.cbUsage);
            groupUsage.Location = new Point(10, 185);
            groupUsage.Name = "groupUsage";
            groupUsage.Size = new Size(285, 50);
            groupUsage.TabIndex = 14;
            groupUsage.TabStop = false;
            groupUsage.Text = "Usage";

            // cbTransceiverType
            cbTransceiverType.DropDownStyle = ComboBoxStyle.DropDownList;
            cbTransceiverType.FormattingEnabled = true;
            cbTransceiverType.Location = new Point(15, 20);
            cbTransceiverType.Name = "cbTransceiverType";
            cbTransceiverType.SelectedItem = null;
            cbTransceiverType.Size = new Size(250, 21);            
            cbTransceiverType.TabIndex = 9;            

            // btnDevelopMentOrPrototype
            this.btnDevelopMentOrPrototype.Checked = true;
            this.btnDevelopMentOrPrototype.Location = new Point(10, 15);
            this.btnDevelopMentOrPrototype.Name = "btnDevelopMentOrPrototype";
            this.btnDevelopMentOrPrototype.Size = new Size(265, 17);
            this.btnDevelopMentOrPrototype.TabIndex = 0;
            this.btnDevelopMentOrPrototype.TabStop = true;
            this.btnDevelopMentOrPrototype.Text = "Standard development/prototype";
            this.btnDevelopMentOrPrototype.Click += new EventHandler(ClickProgramIDFormat);

            // btnLonMarkCertified
            this.btnLonMarkCertified.Location = new Point(10, 35);
            this.btnLonMarkCertified.Name = "btnLonMarkCertified";
            this.btnLonMarkCertified.Size = new Size(265, 17);
            this.btnLonMarkCertified.TabIndex = 1;
            this.btnLonMarkCertified.Text = "Standard LonMark certified";
            this.btnLonMarkCertified.Click += new EventHandler(ClickProgramIDFormat);

            // txtModelNumber
            this.txtModelNumber.Location = new Point(15, 20);
            this.txtModelNumber.Maximum = new decimal(new int[] { 255, 0, 0, 0 });
            this.txtModelNumber.Name = "txtModelNumber";
            this.txtModelNumber.Size = new Size(100, 20);
            this.txtModelNumber.TabIndex = 11;
            this.txtModelNumber.ValueChanged += new EventHandler(ValueChangedModelNumber);            

            // cbUsage
            cbUsage.DropDownStyle = ComboBoxStyle.DropDownList;
            cbUsage.FormattingEnabled = true;
            cbUsage.Location = new Point(15, 20);
            cbUsage.Name = "cbUsage";
            cbUsage.SelectedItem = null;
            cbUsage.Size = new Size(250, 21);            
            cbUsage.TabIndex = 7;            
            cbUsage.SelectedIndexChanged += new EventHandler(SelectedChangedUsage);

            // programID
            programID.Location = new Point(470, 10);
            programID.Name = "programID";
            programID.Size = new Size(300, 55);
            programID.TabIndex = 17;

            // tabPageProgramID
            this.Controls.Add(groupModelNumber);
            this.Controls.Add(groupTransceiverType);
            this.Controls.Add(groupUsage);
            this.Controls.Add(groupDeviceClass);
            this.Controls.Add(groupManufacturer);
            this.Controls.Add(groupFormat);
            this.Controls.Add(programID);
            this.Name = "tabPageProgramID";
            this.Text = "Program ID";

            // resume layout
            groupManufacturer.ResumeLayout(false);
            groupDeviceClass.ResumeLayout(false);
            groupUsage.ResumeLayout(false);
            groupTransceiverType.ResumeLayout(false);
            this.txtModelNumber.EndInit();
            groupModelNumber.ResumeLayout(false);
            groupFormat.ResumeLayout(false);
            this.ResumeLayout(false);
        }

        /// <summary>
        /// Each of the four sections must exist in the resource, because a missing one makes
        /// SelectSingleNode return null. Child nodes that are not elements, such as comments, are
        /// skipped by the as-cast. An element missing Number or Name throws inside the try, and the
        /// empty catch drops just that entry.
        /// </summary>
        private void pLoadProgramIDData()
        {
            string value, desc;
            
            XmlDocument doc = new XmlDocument();
            doc.LoadXml(Resource.SPIDdata);
            
            // Manufacturer IDs fill the manufacturer box, device classes the device class box,
            // device subclasses the usage box and channel types the transceiver box.
            XmlNode xmlNode = doc.SelectSingleNode("SPIDData/ManufacturerIDs");
            for (int i = 0; i < xmlNode.ChildNodes.Count; i++)
            {
                try
                {
                    XmlElement element = xmlNode.ChildNodes[i] as XmlElement;
                    if (element != null)
                    {
                        value = element.Attributes["Number"].Value;
                        desc = element.Attributes["Name"].Value;
                        cbDeviceManufacturer.AddItem(value, desc);
                    }
                }
                catch { }
            }

            xmlNode = doc.SelectSingleNode("SPIDData/DeviceClasses");
            for (int i = 0; i < xmlNode.ChildNodes.Count; i++)
            {
                try
                {
                    XmlElement element = xmlNode.ChildNodes[i] as XmlElement;
                    if (element != null)
                    {
                        value = element.Attributes["Number"].Value;
                        desc = element.Attributes["Name"].Value;
                        cbDeviceClass.AddItem(value, desc);
                    }
                }
                catch { }
            }

            xmlNode = doc.SelectSingleNode("SPIDData/DeviceSubClasses");
            for (int i = 0; i < xmlNode.ChildNodes.Count; i++)
            {
                try
                {
                    XmlElement element = xmlNode.ChildNodes[i] as XmlElement;
                    if (element != null)
                    {
                        value = element.Attributes["Number"].Value;
                        desc = element.Attributes["Name"].Value;
                        cbUsage.AddItem(value, desc);
                    }
                }
                catch { }
            }

            xmlNode = doc.SelectSingleNode("SPIDData/ChannelTypes");
            for (int i = 0; i < xmlNode.ChildNodes.Count; i++)
            {
                try
                {
                    XmlElement element = xmlNode.ChildNodes[i] as XmlElement;
                    if (element != null)
                    {
                        value = element.Attributes["Number"].Value;
                        desc = element.Attributes["Name"].Value;
                        cbTransceiverType.AddItem(value, desc);
                    }
                }
                catch { }
            }

            // Profile is still null while the constructor runs, so the handlers raised by these
            // selections leave every program ID untouched.
            cbDeviceManufacturer.SelectedIndex = 0;
            cbDeviceClass.SelectedIndex = 0;
            cbUsage.SelectedIndex = 0;
            cbTransceiverType.SelectedIndex = 0;
        }

        public ProgramIdControl GetProgramIDControl()
        {
            return programID;
        }
        #endregion

        #region Event Method
        /// <summary>
        /// Reads which radio button is checked after the click and sets Format on the profile's
        /// program ID. The cast throws InvalidCastException if ProgramID is not a LONProgramID.
        /// </summary>
        private void ClickProgramIDFormat(object sender, EventArgs e)
        {            
            if (Profile != null && Profile.ProgramID != null)
            {
                LONProgramID lonProgramID = (LONProgramID)Profile.ProgramID;
                if (btnDevelopMentOrPrototype.Checked)
                {
                    lonProgramID.Format = eSPIDFormat.Development;
                }
                else if (btnLonMarkCertified.Checked)
                {
                    lonProgramID.Format = eSPIDFormat.Standard;
                }
                programID.SetProgramID(lonProgramID);
            }
        }

        private void SelectedChangedDeviceManufacturer(object sender, EventArgs e)
        {
            if (Profile != null && Profile.ProgramID != null)
            {
                ComboBoxItem item = cbDeviceManufacturer.SelectedItem;
                LONProgramID programID = (LONProgramID)Profile.ProgramID;
                // The key is the manufacturer's Number attribute text, and a non-numeric key
                // throws FormatException.
                programID.Manufacturer = Convert.ToInt64(item.Key);
                this.programID.SetProgramID(programID);
            }            
        }

        private void SelectedChangedDeviceClass(object sender, EventArgs e)
        {
            if (Profile != null && Profile.ProgramID != null)
            {
                byte[] deviceClass = new byte[2];              
                ComboBoxItem item = cbDeviceClass.SelectedItem;
                LONProgramID programID = (LONProgramID)Profile.ProgramID;

                // For a key of "3.05" the split gives "3" and "05", so the bytes are 3 and 5. A
                // key without a dot throws IndexOutOfRangeException at values[1], and a part above
                // 255 throws OverflowException.
                string[] values = item.Key.Split('.');
                deviceClass[0] = Convert.ToByte(values[0]);
                deviceClass[1] = Convert.ToByte(values[1]);

                programID.DeviceClass = deviceClass;
                this.programID.SetProgramID(programID);
            }
        }

        private void SelectedChangedUsage(object sender, EventArgs e)
        {
            if (Profile != null && Profile.ProgramID != null)
            {
                ComboBoxItem item = cbUsage.SelectedItem;
                LONProgramID programID = (LONProgramID)Profile.ProgramID;
                // The usage key must parse to 0 to 255, or Convert.ToByte throws.
                programID.Usage = Convert.ToByte(item.Key);
                this.programID.SetProgramID(programID);
            }
        }

        private void ValueChangedModelNumber(object sender, EventArgs e)
        {
            if (Profile != null && Profile.ProgramID != null)
            {
                LONProgramID programID = (LONProgramID)Profile.ProgramID;
                // The spinner's range of 0 to 255 keeps this conversion inside a byte.
                programID.ModelNumber = Convert.ToByte(txtModelNumber.Value);
                this.programID.SetProgramID(programID);
            }
        }
        #endregion
    }
}
