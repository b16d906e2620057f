/*
 * Modal dialog that edits an enumerated value. The constructor takes the type from an item, with a
 * type override winning over the item's own type, plus the current value. Load fills the combo box
 * with the type's states and preselects the current one. OK builds a new value from the chosen
 * entry's text. Typing in the combo is swallowed, so only listed states can be picked. Callers
 * drive it through IFormEditor: ShowEditor, then DialogResult and Value.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using JALBERIO.Common.Items;

namespace JALBERIO.Common.Types.UI
{
    public class FrmEnum : Form, IFormEditor, IItemEditor
    {
        private System.Windows.Forms.ComboBox cmbStates;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.Button setValueBt;
        private System.Windows.Forms.Label lblVarName;

        private IEnumType _enumType;
        private IEnumValue _enumValue;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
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
            this.cmbStates = new System.Windows.Forms.ComboBox();
            this.btnCancel = new System.Windows.Forms.Button();
            this.setValueBt = new System.Windows.Forms.Button();
            this.lblVarName = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // cmbStates
            // 
            this.cmbStates.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest;
            this.cmbStates.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems;
            this.cmbStates.Font = new System.Drawing.Font("Verdana", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.cmbStates.FormattingEnabled = true;
            this.cmbStates.Location = new System.Drawing.Point(3, 32);
            this.cmbStates.Name = "cmbStates";
            this.cmbStates.Size = new System.Drawing.Size(259, 22);
            this.cmbStates.TabIndex = 0;
            this.cmbStates.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.cmbStates_KeyPress);
            // 
            // btnCancel
            // 
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Location = new System.Drawing.Point(182, 59);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(80, 24);
            this.btnCancel.TabIndex = 31;
            this.btnCancel.Text = "&Cancel";
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // setValueBt
            // 
            this.setValueBt.Location = new System.Drawing.Point(88, 59);
            this.setValueBt.Name = "setValueBt";
            this.setValueBt.Size = new System.Drawing.Size(88, 23);
            this.setValueBt.TabIndex = 30;
            this.setValueBt.Text = "&OK";
            this.setValueBt.Click += new System.EventHandler(this.setValueBt_Click);
            // 
            // lblVarName
            // 
            this.lblVarName.Font = new System.Drawing.Font("Verdana", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblVarName.Location = new System.Drawing.Point(1, 13);
            this.lblVarName.Name = "lblVarName";
            this.lblVarName.Size = new System.Drawing.Size(184, 16);
            this.lblVarName.TabIndex = 32;
            this.lblVarName.Text = "Value";
            // 
            // FrmEnum
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(266, 95);
            this.Controls.Add(this.lblVarName);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.setValueBt);
            this.Controls.Add(this.cmbStates);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
            this.MaximumSize = new System.Drawing.Size(272, 119);
            this.MinimumSize = new System.Drawing.Size(272, 119);
            this.Name = "FrmEnum";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Edit value";
            this.Load += new System.EventHandler(this.FrmEnum_Load);
            this.ResumeLayout(false);

        }
        #endregion

        private System.ComponentModel.IContainer components = null;

        public FrmEnum(IItem item)
        {
            InitializeComponent();
            if (item.Name != null && item.Name != "") this.lblVarName.Text = item.Name;

            // The item must implement IOverridableItem, or the cast throws.
            if(((IOverridableItem)item).TypeOverride != null)
                _enumType = (IEnumType)((IOverridableItem)item).TypeOverride;
            else _enumType = (IEnumType)item.Type;
            _enumValue = (IEnumValue)item.Value;
        }
        
        private void loadStates()
        {
            // -1 means no current value, so no state matches and the first entry stays selected.
            int value = -1;
            int index = 0;
            int _i;
        
            int count = _enumType.States.Count;
            if (_enumValue != null)
            {
                value = _enumValue.ToState().Value;
            }
            IState state = null;

            this.Cursor = Cursors.WaitCursor;
            for (_i = 0; _i < count; _i++)
            {
                state = _enumType.States[_i];

                cmbStates.Items.Add(state.ToString());
                // The index of the state whose Value equals the current one is kept. States 0, 1,
                // 2 with current value 2 select index 2, and with duplicate values the last match
                // wins.
                if (value >= 0 && state.Value == value)
                {
                    index = _i;
                }
            }

            cmbStates.SelectedIndex = index;
            this.Cursor = Cursors.Default;
        }

        private void FrmEnum_Load(object sender, System.EventArgs e)
        {
            loadStates();
        }

        private void cmbStates_KeyPress(object sender, KeyPressEventArgs e)
        {
            // Replacing each typed character with '\0' discards it, so the combo acts as a
            // pick-only list.
            e.KeyChar = '\0';
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.Cancel;
            Close();
        }

        private void setValueBt_Click(object sender, EventArgs e)
        {
            // The type receives the selected entry, which is the state's ToString text, so its
            // CreateValue must accept that text.
            _enumValue = (IEnumValue)_enumType.CreateValue(cmbStates.SelectedItem);
            this.DialogResult = DialogResult.OK;
            Close();
        }

        #region IFormEditor Members
        public IValue Value
        {
            get { return _enumValue; }
            // Replaces both the type and the value and refills the list from the new type.
            set { _enumType = (IEnumType)value.Type; _enumValue = (IEnumValue)value; loadStates(); }
        }

        public void ShowEditor()
        {
            ShowDialog();
        }

        public JALBERIO.Common.UoM.MeasureSystem UnitsSystem
        {
            // Accepted and ignored; enumerated values carry no units here.
            set { }
        }

        public System.Windows.Forms.Control ControlOwner
        {
            get { return this.Owner; }
            // A control that is not a Form sets Owner to null.
            set { this.Owner = value as Form; }
        }

        public System.Windows.Forms.FormStartPosition StartPos
        {
            get { return this.StartPosition; }
            set { this.StartPosition = value; }
        }

        #endregion

        #region IFormEditor Members

        DialogResult IFormEditor.DialogResult
        {
            get 
            {
                return this.DialogResult;
            }
        }

        #endregion
    }
}
