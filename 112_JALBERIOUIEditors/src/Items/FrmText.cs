/*
 * Shows a caption and a text box filled from the given value, or from the type's default when none
 * is given. OK builds a new value from the typed text through the type and closes. Cancel closes
 * and leaves the value as it was. Callers read Value and the dialog result after ShowEditor
 * returns, as FrmStructItem does for a field.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

using JALBERIO.Common.Items;
using JALBERIO.Common.Types;

namespace JALBERIO.UI.Editors.Items
{
    /// <summary>
    /// Dialog that edits a text value; the text may be as long as the type.
    /// </summary>
    internal class FrmText : Form, IItemEditor
    {
        private System.Windows.Forms.TextBox txtValue;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.Button setValueBt;
        private System.Windows.Forms.Label lblVarName;

        private ITextType _textType;
        private ITextValue _textValue;

        private void InitializeComponent()
        {
            this.txtValue = new System.Windows.Forms.TextBox();
            this.btnCancel = new System.Windows.Forms.Button();
            this.setValueBt = new System.Windows.Forms.Button();
            this.lblVarName = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // txtValue
            // 
            this.txtValue.Font = new System.Drawing.Font("Verdana", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtValue.Location = new System.Drawing.Point(3, 32);
            this.txtValue.Name = "txtValue";
            this.txtValue.Size = new System.Drawing.Size(259, 22);
            this.txtValue.TabIndex = 0;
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
            // FrmText
            // 
            this.AcceptButton = this.setValueBt;
            this.CancelButton = this.btnCancel;
            this.ClientSize = new System.Drawing.Size(266, 95);
            this.Controls.Add(this.lblVarName);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.setValueBt);
            this.Controls.Add(this.txtValue);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
            this.MaximumSize = new System.Drawing.Size(272, 119);
            this.MinimumSize = new System.Drawing.Size(272, 119);
            this.Name = "FrmText";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Edit value";
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        internal FrmText(string caption, ITextType oType, ITextValue oValue)
        {
            InitializeComponent();
            if (caption != null && caption != "") this.lblVarName.Text = caption;

            _textType = oType;
            // A null value falls back to the type's default; if that default is not an ITextValue,
            // _textValue stays null and the box starts empty.
            if (oValue == null)
                oValue = oType.GetDefault() as ITextValue;
            _textValue = oValue;

            // A length of zero or less sets no limit, so the box keeps its default MaxLength.
            if (oType.Length > 0)
                txtValue.MaxLength = oType.Length;
            if (_textValue != null)
                txtValue.Text = _textValue.ValueAsString;
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.Cancel;
            Close();
        }

        private void setValueBt_Click(object sender, EventArgs e)
        {
            // The value is rebuilt from the text only here, so after Cancel Value is still the
            // value passed in or the type's default.
            _textValue = _textType.CreateValue(txtValue.Text);
            this.DialogResult = DialogResult.OK;
            Close();
        }

        #region IItemEditor Members
        public IValue Value
        {
            get { return _textValue; }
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
