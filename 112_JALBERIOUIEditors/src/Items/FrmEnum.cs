using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

using JALBERIO.Common.Items;
using JALBERIO.Common.Types;

namespace JALBERIO.UI.Editors.Items
{
    /// <summary>
    /// Dialog that lets the user pick one state of an enumerated value from a list.
    /// </summary>
    internal class FrmEnum : Form, IItemEditor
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
            this.cmbStates.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbStates.Font = new System.Drawing.Font("Verdana", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.cmbStates.FormattingEnabled = true;
            this.cmbStates.Location = new System.Drawing.Point(3, 32);
            this.cmbStates.Name = "cmbStates";
            this.cmbStates.Size = new System.Drawing.Size(259, 22);
            this.cmbStates.TabIndex = 0;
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
            this.AcceptButton = this.setValueBt;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.btnCancel;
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
            this.ResumeLayout(false);

        }
        #endregion

        private System.ComponentModel.IContainer components = null;

        internal FrmEnum(string caption, IEnumType oType, IEnumValue oValue)
        {
            InitializeComponent();
            if (caption != null && caption != "") this.lblVarName.Text = caption;

            _enumType = oType;
            _enumValue = oValue;
            loadStates();
        }

        /// <summary>
        /// Fills the list with the name of every state and selects the current one; with no current
        /// value, or none matching, the first entry is selected.
        /// </summary>
        private void loadStates()
        {
            int value = -1;
            int index = 0;

            cmbStates.Items.Clear();
            if (_enumValue != null)
            {
                value = _enumValue.ToState().Value;
            }
            for (int i = 0; i < _enumType.States.Count; i++)
            {
                IState state = _enumType.States[i];
                cmbStates.Items.Add(state.Name);
                if (value >= 0 && state.Value == value)
                {
                    index = i;
                }
            }
            if (cmbStates.Items.Count > 0)
                cmbStates.SelectedIndex = index;
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.Cancel;
            Close();
        }

        private void setValueBt_Click(object sender, EventArgs e)
        {
            _enumValue = _enumType.CreateValue((string)cmbStates.SelectedItem);
            this.DialogResult = DialogResult.OK;
            Close();
        }

        #region IItemEditor Members
        public IValue Value
        {
            get { return _enumValue; }
        }

        public void ShowEditor()
        {
            ShowDialog();
        }

        public System.Windows.Forms.Control ControlOwner
        {
            get { return this.Owner; }
            set { this.Owner = value as Form; }
        }

        public System.Windows.Forms.FormStartPosition StartPos
        {
            get { return this.StartPosition; }
            set { this.StartPosition = value; }
        }

        DialogResult IItemEditor.DialogResult
        {
            get { return this.DialogResult; }
        }
        #endregion
    }
}
