/*
 * Edits a numeric item value as an IPv4 address in a modal dialog. Setting Value turns the value's
 * InternalValue into an IPAddress and shows its dotted text; on OK the text is parsed, and only a
 * valid IPv4 address becomes a new value built by the item's numeric type. Cancel leaves the value
 * unchanged, so callers read Value after ShowEditor returns.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Net;

using JALBERIO.Common.Items;
using JALBERIO.Common.Types;
using JALBERIO.Common.UoM;

namespace JALBERIO.Common.Types.UI
{
	public class FrmIPAddress : System.Windows.Forms.Form, IFormEditor, IItemEditor
	{
        private INumericType	_numType;
        private INumericValue   _numValue;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.Label lblVarName;
        private System.Windows.Forms.Button btnOK;
        private System.Windows.Forms.TextBox txtIP;
        private IPAddress       _ipAddress;

        public FrmIPAddress(IItem item)
		{
			InitializeComponent();

            // A null or empty name keeps the designer's default "IP Address" label.
            if (item.Name != null && item.Name != "") lblVarName.Text = item.Name;

            _numType = (INumericType)item.Type;
            Value = item.Value;
		}

        #region Public Members
        public IValue Value
        {
            get{ return _numValue; }
            set{ _numValue = (INumericValue)value;
                 // IPAddress(long) puts the first octet in the low byte, e.g. 16820416
                 // (0x0100A8C0) shows as 192.168.0.1.
                 _ipAddress = new IPAddress(System.Convert.ToInt64(_numValue.InternalValue));
                 update(); }
        }

		public void ShowEditor()
		{
			ShowDialog();
		}

        public MeasureSystem UnitsSystem
        {
            // The setter ignores its value, since an IP address has no units to convert.
            set{}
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
        #endregion

        #region Private Members
        private void update()
        {
            string ip = _ipAddress.ToString();
            txtIP.Text = ip;
        }
        #endregion

		private void btnCancel_Click(object sender, System.EventArgs e)
		{
			DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.Close();
		}

		private void btnOK_Click(object sender, System.EventArgs e)
		{
            // TryParse also accepts IPv6 text, so the family check is what limits input to IPv4;
            // on failure the form stays open.
            if (IPAddress.TryParse (txtIP.Text, out _ipAddress) && _ipAddress.AddressFamily == System.Net.Sockets.AddressFamily.InterNetwork)
            {
                // Address uses the same byte order as the constructor above, so a value that is
                // opened and confirmed unchanged keeps its number.
                long ip = _ipAddress.Address;
                _numValue = _numType.CreateValue(ip);
                DialogResult = System.Windows.Forms.DialogResult.OK;
                this.Close();
            }
            else MessageBox.Show("The IP Address is not correct.", "", MessageBoxButtons.OK, MessageBoxIcon.Error);
        }

        private void txtIP_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
        {
            char key = e.KeyChar;
            // Only digits, backspace (8) and '.' get through; other keys are dropped by setting
            // KeyChar to '\0'. Pasted text is not filtered here, so btnOK_Click still validates.
            if (!Char.IsDigit(key))
                if (key != 8 && key != '.') e.KeyChar = '\0';
        }

        #region Windows.Forms Designer Code
        private void InitializeComponent()
        {
            this.btnCancel = new System.Windows.Forms.Button();
            this.lblVarName = new System.Windows.Forms.Label();
            this.btnOK = new System.Windows.Forms.Button();
            this.txtIP = new System.Windows.Forms.TextBox();
            this.SuspendLayout();
            // 
            // btnCancel
            // 
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Location = new System.Drawing.Point(138, 79);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(80, 24);
            this.btnCancel.TabIndex = 32;
            this.btnCancel.Text = "&Cancel";
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // lblVarName
            // 
            this.lblVarName.Font = new System.Drawing.Font("Verdana", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblVarName.Location = new System.Drawing.Point(9, 9);
            this.lblVarName.Name = "lblVarName";
            this.lblVarName.Size = new System.Drawing.Size(184, 16);
            this.lblVarName.TabIndex = 31;
            this.lblVarName.Text = "IP Address";
            // 
            // btnOK
            // 
            this.btnOK.Location = new System.Drawing.Point(44, 79);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(88, 23);
            this.btnOK.TabIndex = 30;
            this.btnOK.Text = "&OK";
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // txtIP
            // 
            this.txtIP.Location = new System.Drawing.Point(12, 28);
            this.txtIP.Name = "txtIP";
            this.txtIP.Size = new System.Drawing.Size(195, 20);
            this.txtIP.TabIndex = 33;
            this.txtIP.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txtIP_KeyPress);
            // 
            // FrmIPAddress
            // 
            this.AcceptButton = this.btnOK;
            this.CancelButton = this.btnCancel;
            this.ClientSize = new System.Drawing.Size(219, 104);
            this.Controls.Add(this.txtIP);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.lblVarName);
            this.Controls.Add(this.btnOK);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
            this.MaximumSize = new System.Drawing.Size(225, 128);
            this.MinimumSize = new System.Drawing.Size(225, 128);
            this.Name = "FrmIPAddress";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Edit IP Address";
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion
        #region IFormEditor Members
        System.Windows.Forms.DialogResult IFormEditor.DialogResult
        {
            get
            {
                return DialogResult;
            }
        }
        #endregion  
    }
}
