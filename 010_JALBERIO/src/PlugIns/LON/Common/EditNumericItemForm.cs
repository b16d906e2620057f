/*
 * A modal dialog for editing one numeric value within a range. Assigning OriginalValue fills the
 * current and new value boxes, the min and max labels and the units label from that value and its
 * type, then enables OK only if the text holds a value. Keystrokes are filtered to digits,
 * backspace and at most one decimal separator and one negative sign, and after each key release an
 * out-of-range number is clamped to the nearest bound. OK builds NewValue from the text through
 * the public VarType field, which the caller must set separately from OriginalValue, and then
 * closes the dialog with DialogResult.OK.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

using JALBERIO.Network;
using JALBERIO.Network.LON;
using JALBERIO.Network.LON.LoomWrapper;
using System.Diagnostics;
using System.Globalization;

namespace JALBERIO.PlugIns.LON.Common
{
	public class EditNumericItemForm : System.Windows.Forms.Form
	{
		#region Strings
		/// <summary>
		/// Shown in place of a NaN original value; _isValidValue treats this text like an empty
		/// box, so OK stays disabled until a number is typed.
		/// </summary>
		private const string STR_INVALID = "Invalid";
		#endregion
		private System.Windows.Forms.TextBox newValueTB;
		private System.Windows.Forms.TextBox currentValueTB;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Button setValueBt;
		private System.Windows.Forms.Button btnCancel;
		private System.Windows.Forms.Label lblUnits;
		private System.Windows.Forms.CheckBox chkInvalid;
		private System.Windows.Forms.Label lblMax;
		private System.Windows.Forms.Label Label4;
		private System.Windows.Forms.Label lblMin;
		private System.Windows.Forms.Label Label2;
		private System.Windows.Forms.Label lblVarName;
		/// <summary>
		/// Used only by the OK click to build NewValue, so it must be assigned before OK is
		/// pressed; the bounds come from OriginalValue's own type instead.
		/// </summary>
		public IJCIType VarType;
		private IJCIValue _valueOrig;
		private IJCIValue _valueNew;

        /// <summary>
        /// Bounds are copied from the original value's type by the OriginalValue setter and are
        /// used by pInRange and the key-up clamping.
        /// </summary>
        private float _minValue;
        private float _maxValue;
		#region Windows Form Designer generated code
		private void InitializeComponent()
		{
			this.newValueTB = new System.Windows.Forms.TextBox();
			this.currentValueTB = new System.Windows.Forms.TextBox();
			this.label1 = new System.Windows.Forms.Label();
			this.setValueBt = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.lblUnits = new System.Windows.Forms.Label();
			this.chkInvalid = new System.Windows.Forms.CheckBox();
			this.lblMax = new System.Windows.Forms.Label();
			this.Label4 = new System.Windows.Forms.Label();
			this.lblMin = new System.Windows.Forms.Label();
			this.Label2 = new System.Windows.Forms.Label();
			this.lblVarName = new System.Windows.Forms.Label();
			this.SuspendLayout();
			// 
			// newValueTB
			// 
			this.newValueTB.Location = new System.Drawing.Point(16, 24);
			this.newValueTB.Name = "newValueTB";
			this.newValueTB.Size = new System.Drawing.Size(88, 20);
			this.newValueTB.TabIndex = 1;
			this.newValueTB.Text = "";
			this.newValueTB.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			this.newValueTB.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.newValueTB_KeyPress);
			this.newValueTB.KeyUp += new System.Windows.Forms.KeyEventHandler(this.newValueTB_KeyUp);
			// 
			// currentValueTB
			// 
			this.currentValueTB.Location = new System.Drawing.Point(80, 216);
			this.currentValueTB.Name = "currentValueTB";
			this.currentValueTB.ReadOnly = true;
			this.currentValueTB.Size = new System.Drawing.Size(120, 20);
			this.currentValueTB.TabIndex = 1;
			this.currentValueTB.Text = "";
			this.currentValueTB.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			this.currentValueTB.Visible = false;
			// 
			// label1
			// 
			this.label1.Location = new System.Drawing.Point(16, 216);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(48, 23);
			this.label1.TabIndex = 2;
			this.label1.Text = "Current";
			this.label1.Visible = false;
			// 
			// setValueBt
			// 
			this.setValueBt.Location = new System.Drawing.Point(16, 104);
			this.setValueBt.Name = "setValueBt";
			this.setValueBt.Size = new System.Drawing.Size(88, 23);
			this.setValueBt.TabIndex = 3;
			this.setValueBt.Text = "OK";
			this.setValueBt.Click += new System.EventHandler(this.setValueBt_Click);
			// 
			// btnCancel
			// 
			this.btnCancel.Location = new System.Drawing.Point(120, 104);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new System.Drawing.Size(80, 24);
			this.btnCancel.TabIndex = 19;
			this.btnCancel.Text = "Cancel";
			this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
			// 
			// lblUnits
			// 
			this.lblUnits.Location = new System.Drawing.Point(112, 16);
			this.lblUnits.Name = "lblUnits";
			this.lblUnits.Size = new System.Drawing.Size(96, 23);
			this.lblUnits.TabIndex = 17;
			this.lblUnits.Text = "[ ]";
			// 
			// chkInvalid
			// 
			this.chkInvalid.Location = new System.Drawing.Point(16, 168);
			this.chkInvalid.Name = "chkInvalid";
			this.chkInvalid.Size = new System.Drawing.Size(184, 24);
			this.chkInvalid.TabIndex = 16;
			this.chkInvalid.Text = "Invalid";
			this.chkInvalid.Visible = false;
			this.chkInvalid.CheckedChanged += new System.EventHandler(this.chkInvalid_CheckedChanged);
			// 
			// lblMax
			// 
			this.lblMax.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.lblMax.Location = new System.Drawing.Point(120, 72);
			this.lblMax.Name = "lblMax";
			this.lblMax.Size = new System.Drawing.Size(80, 24);
			this.lblMax.TabIndex = 15;
			this.lblMax.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// Label4
			// 
			this.Label4.BackColor = System.Drawing.Color.RoyalBlue;
			this.Label4.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.Label4.ForeColor = System.Drawing.Color.White;
			this.Label4.Location = new System.Drawing.Point(120, 56);
			this.Label4.Name = "Label4";
			this.Label4.Size = new System.Drawing.Size(80, 16);
			this.Label4.TabIndex = 14;
			this.Label4.Text = "Max Value";
			this.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// lblMin
			// 
			this.lblMin.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.lblMin.Location = new System.Drawing.Point(16, 72);
			this.lblMin.Name = "lblMin";
			this.lblMin.Size = new System.Drawing.Size(88, 24);
			this.lblMin.TabIndex = 13;
			this.lblMin.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// Label2
			// 
			this.Label2.BackColor = System.Drawing.Color.RoyalBlue;
			this.Label2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.Label2.ForeColor = System.Drawing.Color.White;
			this.Label2.Location = new System.Drawing.Point(16, 56);
			this.Label2.Name = "Label2";
			this.Label2.Size = new System.Drawing.Size(88, 16);
			this.Label2.TabIndex = 12;
			this.Label2.Text = "Min Value";
			this.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// lblVarName
			// 
			this.lblVarName.Location = new System.Drawing.Point(16, 8);
			this.lblVarName.Name = "lblVarName";
			this.lblVarName.Size = new System.Drawing.Size(184, 16);
			this.lblVarName.TabIndex = 10;
			this.lblVarName.Text = "Value:";
			// 
			// EditNumericItemForm
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(216, 141);
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.lblUnits);
			this.Controls.Add(this.chkInvalid);
			this.Controls.Add(this.lblMax);
			this.Controls.Add(this.Label4);
			this.Controls.Add(this.lblMin);
			this.Controls.Add(this.Label2);
			this.Controls.Add(this.lblVarName);
			this.Controls.Add(this.setValueBt);
			this.Controls.Add(this.label1);
			this.Controls.Add(this.newValueTB);
			this.Controls.Add(this.currentValueTB);
			this.Name = "EditNumericItemForm";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Edit value...";
			this.ResumeLayout(false);

		}
		#endregion

		private System.ComponentModel.IContainer components = null;

		public EditNumericItemForm()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
		}
		public IJCIValue OriginalValue
		{
			get
			{
				return _valueOrig;
			}
			// Populates every display control, so assign this before showing the dialog.
			set
			{
				_valueOrig = value;

				// Writes control text, so it must run on the UI thread.
				Debug.Assert(!InvokeRequired,"Wrong thread!!!");
				string[,] voDetails = _valueOrig.Details;

				double voValue = _valueOrig.ToNumeric();
				if (Double.IsNaN(voValue))
					currentValueTB.Text = STR_INVALID;
				else
					currentValueTB.Text = voValue.ToString();

				newValueTB.Text = currentValueTB.Text;

				// The double bounds are narrowed to float, which can round very large or very
				// precise limits.
				this._minValue = (float)_valueOrig.VarType.Min.ToNumeric();
				this._maxValue = (float)_valueOrig.VarType.Max.ToNumeric();
				this.lblMin.Text = this._minValue.ToString();
				this.lblMax.Text = this._maxValue.ToString();

				// set units
				lblUnits.Text = voDetails[6,1];

				// Sets OK's enabled state for the copied text, for example NaN gives "Invalid" and
				// disables OK.
				_isValidValue();
			}
		}
		public IJCIValue NewValue
		{
			get
			{
				return _valueNew;
			}
			set
			{
				_valueNew = value;
			}
		}

		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}
		private void setValueBt_Click(object sender, System.EventArgs e)
		{
			// A checked Invalid box skips the text check, though the box starts hidden.
			if (this.chkInvalid.Checked || this._isValidValue())
			{
				// NewValue is assigned only here, so Cancel leaves it unchanged.
				_valueNew = this.VarType.createInstance(this.newValueTB.Text);
				this.DialogResult = DialogResult.OK;
			}
		}

		private void btnCancel_Click(object sender, System.EventArgs e)
		{
			this.DialogResult = DialogResult.Cancel;
		}

		private void newValueTB_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
		{
			// permit backspace
			if (e.KeyChar == (char)8)
				return;

			// Letters, spaces and symbols are swallowed, while punctuation such as '.', ',' or '-'
			// goes on to _isValidChar.
			if (!Char.IsDigit(e.KeyChar))
			{
				if (Char.IsPunctuation(e.KeyChar))  //check for valid punctuation
				{
					if (!this._isValidChar(e.KeyChar))
						e.Handled = true;

				}
				else
					e.Handled = true;
			}

		}
		private bool _isValidChar(char c)
		{
			string voDecimalSeparator = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator;
			string voSign = CultureInfo.CurrentCulture.NumberFormat.NegativeSign;

			// Rejecting any character already present allows one separator and one sign, so typing
			// '.' into "1.5" is ignored.
			if(this.newValueTB.Text.IndexOf(c) != -1)
				return false;
			else if (c.ToString() == voDecimalSeparator && newValueTB.SelectionStart == 1 && newValueTB.Text.IndexOf(voSign) != -1)
				return false;
			else if(c.ToString() == voDecimalSeparator && newValueTB.Text.Length > 0)
				return true;
			else if (c.ToString() == voSign && newValueTB.SelectionStart == 0)
				return true;
			else
				return false;
		}
		private Boolean _isValidValue()
		{
			string voDecimalSeparator = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator;
			string voSign = CultureInfo.CurrentCulture.NumberFormat.NegativeSign;

			// Also sets OK's enabled state, so callers both test and update the button.
			if (this.newValueTB.Text.Length == 0 
				|| this.newValueTB.Text == voSign
				|| STR_INVALID.Equals(this.newValueTB.Text))
			{
				setValueBt.Enabled = false;
				return false;
			}
			else
			{
				setValueBt.Enabled = true;
				return true;
			}
		}

		private bool pInRange()
		{
			try
			{
                // Parses with the current culture, and any parse failure counts as out of range.
                float value = float.Parse(newValueTB.Text);
                if (value >= _minValue && value <= _maxValue)
                    return true;

                return false;
			
            }
			catch (Exception)
			{
				return false;
			}
		}
		/// <summary>
		/// With min 0 and max 100, typing "150" becomes "100" on key release.
		/// </summary>
		private void newValueTB_KeyUp(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			if (_isValidValue())
			{
				if (!pInRange())
				{
					try
					{
						if(Single.Parse(this.newValueTB.Text) > _maxValue)
							this.newValueTB.Text = _maxValue.ToString();
						else if(Single.Parse(this.newValueTB.Text) < _minValue)
							this.newValueTB.Text = _minValue.ToString();
					}
					catch (Exception)
					{
						// Text that passes _isValidValue but will not parse is reset to the
						// minimum.
						this.newValueTB.Text = _minValue.ToString();
					}
                    finally
                    {
                        // Selecting the clamped text lets the next keystroke replace it.
                        newValueTB.SelectAll();
                    }	
			
				}
			}
		}

		private void chkInvalid_CheckedChanged(object sender, System.EventArgs e)
		{
			if (chkInvalid.Checked)
			{
			}
			else
			{
			}
		}
	}
}
