/*
 * Network tuning tab for a LON profile, showing heartbeat timings and change-of-value (COV)
 * variables. The constructor builds the controls and fills the three timing combos from the same
 * XML timing node. Load reads the send/receive heartbeat and min send time values from the
 * profile, then lists every COV tuning variable. Selecting a COV item shows its name, its delta
 * value in the current measure system with its unit, and the names of its linked items. Hiding or
 * showing the tab clears those detail fields.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using JALBERIO.Common.Types;
using JALBERIO.FX.Profiles.LON;
using JALBERIO.FX.UI.LON.Control;
using System.Xml;

namespace JALBERIO.FX.UI.LON {
    /// <summary>
    /// Network Tuning
    /// </summary>
    public class TabPageNetworkTuning : TabPageExt {

        private ListView listChangeOfValue;
        private GroupBox groupHeartBeatManagement = new GroupBox();
        private JALBERIO.FX.UI.LON.Control.ComboBoxExt cbReceiveHeartBeat;
        private JALBERIO.FX.UI.LON.Control.ComboBoxExt cbSendHeartBeat;        
        private JALBERIO.FX.UI.LON.Control.ComboBoxExt cbMinSendTime;
        private TextBox txtCOVName;
        private TextBox txtDeltaValue;
        private Label lbDeltaUnit;
        private GroupBox groupChangeOfValueManagement = new GroupBox();
        private ListBox listCOVNVOs;

        /// <summary>
        /// Class Constructor
        /// </summary>
        public TabPageNetworkTuning() {
            if (!this.DesignMode) {
                pInitializeComponent();
                pLoadTiming();
            }
        }

        /// <summary>
        /// Load
        /// </summary>
        public override void Load() {
            if (base.Profile != null) {
                // All three combos are disabled before any value is read, and this method never
                // sets Enabled back to true. The else branches only repeat the disable when a
                // value is missing or not numeric.
                cbMinSendTime.Enabled = false;
                cbReceiveHeartBeat.Enabled = false;
                cbSendHeartBeat.Enabled = false;                                                

                LONNetworkTuningCP heartBeatLONItem = Profile.GetReceiveHeartBeatVariable();
                if (heartBeatLONItem != null && heartBeatLONItem.Value is INumericValue) {
                    // The profile value goes through ToNumeric and Convert.ToString, so 10 becomes
                    // "10". It is paired with an empty description, and the same pattern is used
                    // for the other two combos.
                    cbReceiveHeartBeat.SelectedItem = new ComboBoxItem(Convert.ToString(((INumericValue)heartBeatLONItem.Value).ToNumeric()), "");
                } else {
                    cbReceiveHeartBeat.Enabled = false;
                }

                heartBeatLONItem = Profile.GetSendHeartBeatVariable();
                if (heartBeatLONItem != null && heartBeatLONItem.Value is INumericValue) {
                    cbSendHeartBeat.SelectedItem = new ComboBoxItem(Convert.ToString(((INumericValue)heartBeatLONItem.Value).ToNumeric()), "");
                } else {
                    cbSendHeartBeat.Enabled = false;
                }

                LONNetworkTuningCP minSendTimeLONItem = Profile.GetMinSendTimeVariable();
                if (minSendTimeLONItem != null && minSendTimeLONItem.Value is INumericValue) {
                    cbMinSendTime.SelectedItem = new ComboBoxItem(Convert.ToString(((INumericValue)minSendTimeLONItem.Value).ToNumeric()), "");
                } else {
                    cbMinSendTime.Enabled = false;
                }

                List<LONNetworkTuningCP> listNetworkTuning = Profile.GetLONNetworkTuningCPList();
                listChangeOfValue.Items.Clear();
                // populate list of COV variables
                for (int i = 0; i < listNetworkTuning.Count; i++) {
                    if (Utility.IsCOV(listNetworkTuning[i])) {
                        ListViewItem item = new ListViewItem();
                        // Tag keeps the tuning object so that OnSelectionChangedChangeOfValue can
                        // cast it back when the item is selected.
                        item.Tag = listNetworkTuning[i];
                        item.Text = ((LONNetworkItem)listNetworkTuning[i]).Name;
                        listChangeOfValue.Items.Add(item);
                    }
                }
                if (listChangeOfValue.Items.Count == 0) {
                    cbMinSendTime.Enabled = false;
                }
            }
        }

        #region Fields

        #endregion Fields

        #region MethodsConstructors

        private void pInitializeComponent() {
            Label lbReceiveHeartBeat = new Label();
            Label lbSendHeartBeat = new Label();
            Label lbMinSendTime = new Label();
            Label lbCOVName = new Label();
            Label lbDeltaValue = new Label();
            Label lbCOVNVOs = new Label();
            ColumnHeader columnHeader1 = new ColumnHeader();
            this.cbReceiveHeartBeat = new JALBERIO.FX.UI.LON.Control.ComboBoxExt();
            this.cbSendHeartBeat = new JALBERIO.FX.UI.LON.Control.ComboBoxExt();
            this.listChangeOfValue = new System.Windows.Forms.ListView();
            this.txtCOVName = new System.Windows.Forms.TextBox();
            this.txtDeltaValue = new System.Windows.Forms.TextBox();
            this.lbDeltaUnit = new System.Windows.Forms.Label();
            this.listCOVNVOs = new System.Windows.Forms.ListBox();
            this.cbMinSendTime = new JALBERIO.FX.UI.LON.Control.ComboBoxExt();
            this.SuspendLayout();
            this.groupHeartBeatManagement.SuspendLayout();
            this.groupChangeOfValueManagement.SuspendLayout();
            // 
            // lbReceiveHeartBeat
            // 
            lbReceiveHeartBeat.Location = new System.Drawing.Point(10, 55);
            lbReceiveHeartBeat.Name = "label2";
            lbReceiveHeartBeat.Size = new System.Drawing.Size(105, 20);
            lbReceiveHeartBeat.TabIndex = 8;
            lbReceiveHeartBeat.Text = "Receive HeartBeat";
            lbReceiveHeartBeat.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // lbSendHeartBeat
            // 
            lbSendHeartBeat.Location = new System.Drawing.Point(10, 25);
            lbSendHeartBeat.Name = "label1";
            lbSendHeartBeat.Size = new System.Drawing.Size(105, 20);
            lbSendHeartBeat.TabIndex = 6;
            lbSendHeartBeat.Text = "Send HeartBeat";
            lbSendHeartBeat.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // cbReceiveHeartBeat
            // 
            this.cbReceiveHeartBeat.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbReceiveHeartBeat.FormattingEnabled = true;
            this.cbReceiveHeartBeat.Location = new System.Drawing.Point(120, 55);
            this.cbReceiveHeartBeat.Name = "cbReceiveHeartBeat";
            this.cbReceiveHeartBeat.SelectedItem = null;
            this.cbReceiveHeartBeat.Size = new System.Drawing.Size(150, 21);
            this.cbReceiveHeartBeat.TabIndex = 9;
            // 
            // cbSendHeartBeat
            // 
            this.cbSendHeartBeat.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbSendHeartBeat.FormattingEnabled = true;
            this.cbSendHeartBeat.Location = new System.Drawing.Point(120, 25);
            this.cbSendHeartBeat.Name = "cbSendHeartBeat";
            this.cbSendHeartBeat.SelectedItem = null;
            this.cbSendHeartBeat.Size = new System.Drawing.Size(150, 21);
            this.cbSendHeartBeat.TabIndex = 7;
            // groupChangeOfValueManagement
            // 
            this.groupChangeOfValueManagement.Controls.Add(this.listChangeOfValue);
            this.groupChangeOfValueManagement.Controls.Add(this.cbMinSendTime);
            this.groupChangeOfValueManagement.Controls.Add(lbMinSendTime);
            this.groupChangeOfValueManagement.Controls.Add(lbCOVName);
            this.groupChangeOfValueManagement.Controls.Add(this.txtCOVName);
            this.groupChangeOfValueManagement.Controls.Add(lbDeltaValue);
            this.groupChangeOfValueManagement.Controls.Add(this.txtDeltaValue);
            this.groupChangeOfValueManagement.Controls.Add(this.lbDeltaUnit);
            this.groupChangeOfValueManagement.Controls.Add(lbCOVNVOs);
            this.groupChangeOfValueManagement.Controls.Add(this.listCOVNVOs);
            this.groupChangeOfValueManagement.Location = new System.Drawing.Point(5, 5);
            this.groupChangeOfValueManagement.Name = "groupCOVManagement";
            this.groupChangeOfValueManagement.Size = new System.Drawing.Size(765, 215);
            this.groupChangeOfValueManagement.TabIndex = 1;
            this.groupChangeOfValueManagement.TabStop = false;
            this.groupChangeOfValueManagement.Text = "COV/COS management";
            // 
            // groupHeartBeatManagement
            // 
            this.groupHeartBeatManagement.Controls.Add(this.cbReceiveHeartBeat);
            this.groupHeartBeatManagement.Controls.Add(lbReceiveHeartBeat);
            this.groupHeartBeatManagement.Controls.Add(this.cbSendHeartBeat);
            this.groupHeartBeatManagement.Controls.Add(lbSendHeartBeat);
            this.groupHeartBeatManagement.Location = new System.Drawing.Point(5, 225);
            this.groupHeartBeatManagement.Name = "groupHeartBeatManagement";
            this.groupHeartBeatManagement.Size = new System.Drawing.Size(765, 140);
            this.groupHeartBeatManagement.TabIndex = 1;
            this.groupHeartBeatManagement.TabStop = false;
            this.groupHeartBeatManagement.Text = "HeartBeat management";
            // 
            // listChangeOfValue
            // 
            this.listChangeOfValue.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            columnHeader1});
            this.listChangeOfValue.FullRowSelect = true;
            this.listChangeOfValue.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None;
            this.listChangeOfValue.Location = new System.Drawing.Point(10, 35);
            this.listChangeOfValue.Name = "listChangeOfValue";
            this.listChangeOfValue.Size = new System.Drawing.Size(265, 138);
            this.listChangeOfValue.TabIndex = 18;
            this.listChangeOfValue.UseCompatibleStateImageBehavior = false;
            this.listChangeOfValue.View = System.Windows.Forms.View.Details;
            this.listChangeOfValue.ItemSelectionChanged += new System.Windows.Forms.ListViewItemSelectionChangedEventHandler(this.OnSelectionChangedChangeOfValue);
            columnHeader1.Text = "";
            columnHeader1.Width = 260;
            // 
            // lbMinSendTime
            // 
            lbMinSendTime.Location = new System.Drawing.Point(495, 185);
            lbMinSendTime.Name = "label3";
            lbMinSendTime.Size = new System.Drawing.Size(105, 20);
            lbMinSendTime.TabIndex = 16;
            lbMinSendTime.Text = "Min Send Time";
            lbMinSendTime.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // listCOVNVOs
            // 
            this.listCOVNVOs.Location = new System.Drawing.Point(535, 35);
            this.listCOVNVOs.Name = "listCOVNVOs";
            this.listCOVNVOs.Size = new System.Drawing.Size(215, 134);
            this.listCOVNVOs.TabIndex = 11;
            // 
            // lbCOVName
            // 
            lbCOVName.Location = new System.Drawing.Point(255, 35);
            lbCOVName.Name = "lbCOVName";
            lbCOVName.Size = new System.Drawing.Size(90, 20);
            lbCOVName.TabIndex = 1;
            lbCOVName.Text = "Name";
            lbCOVName.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // txtCOVName
            // 
            this.txtCOVName.BackColor = System.Drawing.SystemColors.InactiveBorder;
            this.txtCOVName.Enabled = false;
            this.txtCOVName.Location = new System.Drawing.Point(350, 35);
            this.txtCOVName.Name = "txtCOVName";
            this.txtCOVName.Size = new System.Drawing.Size(165, 20);
            this.txtCOVName.TabIndex = 5;
            this.txtCOVName.TabStop = false;
            this.cbMinSendTime.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbMinSendTime.FormattingEnabled = true;
            this.cbMinSendTime.Location = new System.Drawing.Point(605, 185);
            this.cbMinSendTime.Name = "cbMinSendTime";
            this.cbMinSendTime.SelectedItem = null;
            this.cbMinSendTime.Size = new System.Drawing.Size(150, 21);
            this.cbMinSendTime.TabIndex = 17;
            // 
            // lbDeltaValue
            // 
            lbDeltaValue.Location = new System.Drawing.Point(255, 60);
            lbDeltaValue.Name = "lbDeltaValue";
            lbDeltaValue.Size = new System.Drawing.Size(90, 20);
            lbDeltaValue.TabIndex = 2;
            lbDeltaValue.Text = "Delta Value";
            lbDeltaValue.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // txtDeltaValue
            // 
            this.txtDeltaValue.BackColor = System.Drawing.SystemColors.InactiveBorder;
            this.txtDeltaValue.Enabled = false;
            this.txtDeltaValue.Location = new System.Drawing.Point(350, 60);
            this.txtDeltaValue.Name = "txtDeltaValue";
            this.txtDeltaValue.Size = new System.Drawing.Size(90, 20);
            this.txtDeltaValue.TabIndex = 6;
            this.txtDeltaValue.TabStop = false;
            this.txtDeltaValue.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // lbDeltaUnit
            // 
            this.lbDeltaUnit.Location = new System.Drawing.Point(445, 60);
            this.lbDeltaUnit.Name = "lbDeltaUnit";
            this.lbDeltaUnit.Size = new System.Drawing.Size(30, 20);
            this.lbDeltaUnit.TabIndex = 7;
            this.lbDeltaUnit.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lbCOVNVOs
            // 
            lbCOVNVOs.Location = new System.Drawing.Point(532, 16);
            lbCOVNVOs.Name = "lbCOVNVOs";
            lbCOVNVOs.Size = new System.Drawing.Size(87, 13);
            lbCOVNVOs.TabIndex = 10;
            lbCOVNVOs.Text = "Applies to NVOs:";
            // 
            // TabPageNetworkTuning
            // 
            this.Controls.Add(this.groupChangeOfValueManagement);
            this.Controls.Add(this.groupHeartBeatManagement);
            this.Name = "tabPageNetworkTuning";
            this.Text = "Network tuning info";
            this.groupHeartBeatManagement.ResumeLayout(false);
            this.groupChangeOfValueManagement.ResumeLayout(false);
            this.ResumeLayout(false);
        }

        #endregion MethodsConstructors

        #region MethodsEvent

        /// <summary>
        /// ItemSelectionChanged fires on deselection as well as selection, so the fields show
        /// whichever item changed last. In SI the raw numeric value is shown. Otherwise it is
        /// converted to the active measure system and formatted to three decimals, for example 2.5
        /// becomes "2.500". A non-numeric value leaves the delta text and unit as they were, while
        /// the name and linked list still update.
        /// </summary>
        private void OnSelectionChangedChangeOfValue(object sender, ListViewItemSelectionChangedEventArgs e) {
            LONNetworkTuningCP networkTuningVariable = (LONNetworkTuningCP)e.Item.Tag;
            txtCOVName.Text = networkTuningVariable.Name;
            if (networkTuningVariable.Value is INumericValue) {
                if (LONPlugInFormController.MeasureSystem == JALBERIO.Common.UoM.MeasureSystem.SI) {
                    txtDeltaValue.Text = Convert.ToString(((INumericValue)networkTuningVariable.Value).ToNumeric());
                } else {
                    double valueCalc = Utility.ConvertFromInternalValueToMeasureSystem((JALBERIO.Common.UoM.eMeasureSystem)LONPlugInFormController.MeasureSystem, (NumericType)networkTuningVariable.Type, (NumericValue)networkTuningVariable.Value);
                    txtDeltaValue.Text = valueCalc.ToString("0.000");
                }
                lbDeltaUnit.Text = ((NumericType)networkTuningVariable.Type).UnitsOfMeasures[(JALBERIO.Common.UoM.eMeasureSystem)LONPlugInFormController.MeasureSystem].Unit.Label;
            }
            pUpdateLinkedItems(networkTuningVariable);
        }

        /// <summary>
        /// The list is rebuilt from scratch each time, and linked entries whose NetworkItem is null
        /// are left out.
        /// </summary>
        private void pUpdateLinkedItems(LONNetworkTuningCP item) {
            listCOVNVOs.Items.Clear();
            if (item.LinkedItem.Count > 0) {
                for (int i = 0; i < item.LinkedItem.Count; i++) {
                    if (item.LinkedItem[i].NetworkItem != null) {
                        listCOVNVOs.Items.Add(item.LinkedItem[i].Name);
                    }
                }
            }
        }

        #endregion MethodsEvent

        /// <summary>
        /// Each child of the timing node becomes one entry in every combo, with the same Value and
        /// Description attributes. Every child therefore needs both attributes, and all three
        /// combos end up with identical choices.
        /// </summary>
        private void pLoadTiming() {
            XmlUtility _utility = new XmlUtility();
            XmlNode oNodo = _utility.GetTiming();
            cbSendHeartBeat.Items.Clear();
            cbReceiveHeartBeat.Items.Clear();
            cbMinSendTime.Items.Clear();
            for (int i = 0; i < oNodo.ChildNodes.Count; i++) {
                XmlElement elemento = (XmlElement)oNodo.ChildNodes[i];
                if (elemento != null) {
                    String valor = elemento.Attributes["Value"].Value;
                    String descripcion = elemento.Attributes["Description"].Value;
                    cbReceiveHeartBeat.AddItem(valor, descripcion);
                    cbSendHeartBeat.AddItem(valor, descripcion);
                    cbMinSendTime.AddItem(valor, descripcion);
                }
            }
        }

        /// <summary>
        /// Min send time can be chosen only when at least one COV variable is listed, which matches
        /// the check at the end of Load.
        /// </summary>
        private void CheckMinSendTimeVariableStatus() {
            if (listChangeOfValue.Items.Count > 0) {
                cbMinSendTime.Enabled = true;
            } else {
                cbMinSendTime.Enabled = false;
            }
        }

        /// <summary>
        /// The detail fields are cleared on every show or hide, so no stale COV details stay
        /// visible. The selection in listChangeOfValue itself is kept.
        /// </summary>
        protected override void OnVisibleChanged(EventArgs e) {
            listCOVNVOs.Items.Clear();
            txtCOVName.Text = "";
            txtDeltaValue.Text = "";
        }
    }
}
