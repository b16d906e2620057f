/*
 * A modal dialog for editing one numeric or analog value. _init reads the type's units for the
 * current measure system to set the bounds, the decimals, the format string and the units label,
 * then shows the value or the word Invalid. KeyPress filtering limits what can be typed, and
 * TextChanged enables OK only while the text parses. OK checks the range, rounds the number,
 * builds a new value through the type and closes the dialog. The UnitsSystem setter and the Value
 * setter both re-run _init, so the shown state always follows the last call.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Globalization;
using System.Windows.Forms;
using JALBERIO.Common.Types;
using JALBERIO.Common.Types.Signals;
using JALBERIO.Common.Items;
using JALBERIO.Utilities.Converters;

namespace JALBERIO.Common.Types.UI
{
	/// <summary>
	/// Callers show the form with ShowEditor and then read DialogResult. Value holds a newly
	/// created object only after OK has passed the range check.
	/// </summary>
	public class FrmNumeric : System.Windows.Forms.Form, IFormEditor
	{
		private System.Windows.Forms.Button btnCancel;
		private System.Windows.Forms.Label lblUnits;
		private System.Windows.Forms.Label lblMax;
		private System.Windows.Forms.Label Label4;
		private System.Windows.Forms.Label lblMin;
		private System.Windows.Forms.Label Label2;
		private System.Windows.Forms.Label lblVarName;
		private System.Windows.Forms.Button btnOK;
		private System.Windows.Forms.TextBox txtValue;
		protected internal System.Windows.Forms.CheckBox chkInvalid;
		/// <summary>
		/// _init sets _numType when the type is a NumericType and sets _anaType otherwise. OK
		/// builds its result through whichever of the two is non-null.
		/// </summary>
		protected AnalogType _anaType = null;
		private INumericType  _numType = null;
		private INumericValue _numValue = null;
		private double        _min;
		private double        _max;
		private int           _decimals;
		private UoM.eMeasureSystem _measureSystem;
		private string formatString;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components = null;
		/// <summary>
		/// True while the item constructor runs, so the CheckedChanged handler ignores _init
		/// setting the Invalid box.
		/// </summary>
		private bool loading = false;
		/// <summary>
		/// These hold the text and value shown on entry. Escape restores the text, unchecking
		/// Invalid restores the value, and OK falls back to the value when the rounded entry is
		/// within epsilon of it.
		/// </summary>
		private string m_strEnterValue;
		private double m_dblEnterValue;
		protected override void Dispose(bool disposing)
		{
			if( disposing )
			{
				if ( components != null ) 
					components.Dispose();
			}
			base.Dispose( disposing );
		}
		/// <summary>
		/// Loads no type or value, so the type, value and range fields stay unset until _init runs.
		/// </summary>
		protected internal FrmNumeric()
		{
			//do not use, required for inheritance
			InitializeComponent();
		
		}

		internal FrmNumeric(Items.IItem item)
		{
			loading = true;
			InitializeComponent();
			// A null or empty name keeps the designer caption "Value".
			if (item.Name != null && item.Name != "")
				this.lblVarName.Text = item.Name;
			this._init(item.Type, item.Value);
			this.loading = false;
		}

		private bool   _isValidChar(char c)
		{
			string sd = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator;
			string ss = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NegativeSign;

			if (this.txtValue.Text.IndexOf(c) != -1)   return false;
			if (c.ToString() == sd && this.txtValue.Text.Length > 0)
				return true;
			else if (c.ToString() == ss && this.txtValue.SelectionStart == 0)
				return true;
			else
				return false;
		}

		/// <summary>
		/// Returns false for blank text and true for the literal "Invalid", so OK stays enabled
		/// while the Invalid box is checked. Commas are turned into dots before parsing, and any
		/// parse exception counts as not a number.
		/// </summary>
		private bool pValidateNumber(string strValue)
		{
			bool returnValue = false;
			strValue = strValue.Trim();
			if (strValue.Length == 0)
			{
				return false;
			}
			else if (strValue == "Invalid")
			{
				return true; 
			}
			else
			{
				strValue = strValue.Replace(',','.');
				bool blnError = false;
				try
				{
					double doubleValue;	
					doubleValue = double.Parse(strValue);
				}
				catch(Exception ex)
				{
					blnError = true;
					string msg = ex.Message;
				}
				returnValue = !(blnError);
				return returnValue;
			}
		}

		/// <summary>
		/// When the Invalid box is checked, the check is skipped and the method returns true.
		/// Otherwise the text is compared with the max and then the min. For example, with a max of
		/// 100 and the text 150, a warning is shown, the text becomes 100 and is selected, and OK
		/// does not close the form.
		/// </summary>
		private bool pInRange()
		{
			bool returnValue = true;
			string strValue = null;
			//Avoid range check if the value is invalid
			if (chkInvalid.Checked) return true;
			double val = Double.Parse(this.txtValue.Text);
			string	strMsg = null;
			if (val > this._max)
			{
				returnValue = false;
				strValue = this._max.ToString();
				strMsg = "The value is greater than " + this._max.ToString();
			}
			if(val < this._min)			
			{
				returnValue = false;
				strValue = this._min.ToString();
				strMsg = "The value is less than " + this._min.ToString();
			}
			if (!returnValue)
			{
				MessageBox.Show(this, strMsg, "Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning);
				this.txtValue.Text = strValue;
				txtValue.Focus();
				this.txtValue.SelectAll();
			}
			return returnValue;
		}

		protected void _init(IType oType, IValue oValue)
		{
			UoM.ISystemUoM uom = null;
			// The measure system must be known before the units lookup. It is taken from the
			// incoming value, or defaults to US.
			this._measureSystem = oValue != null ? ((INumericValue)oValue).System : UoM.eMeasureSystem.US;
			if (oType is NumericType)
			{
				_numType = (INumericType)oType;
				uom  = _numType.UnitsOfMeasures[_measureSystem];
				formatString = "{0:" + _numType.GetFormatString(_measureSystem) + "}";
			}
			else
			{
				_anaType = (AnalogType)oType;
				uom = _anaType.UnitsOfMeasures[_measureSystem];
				this.formatString = "{0:" + _anaType.GetFormatString(_measureSystem) + "}";
			}

			// With no incoming value, the type's Invalid value is used when the type has one;
			// otherwise its default value is used, and the system is set to US.
			_numValue = (INumericValue)oValue;
			if(this._numValue != null)
			{
				this._measureSystem = this._numValue.System;
			}
			else
			{
				this._measureSystem = UoM.eMeasureSystem.US;
				if (oType.HasInvalid)
				{
					_numValue = (INumericValue)_numType.Invalid;
					_numValue.System = this._measureSystem;
				}
				else
				{
					if (this._numType is NumericType)
						this._numValue = (INumericValue)((NumericType)this._numType).GetDefault();
					else
						this._numValue = (INumericValue)this._anaType.GetDefault();
				}
			}

			this.chkInvalid.Enabled = oType.HasInvalid;
			this.chkInvalid.Checked = oType.HasInvalid && this._numValue.IsInvalid;
			this.txtValue.Enabled = !this.chkInvalid.Checked;

			_decimals = uom.Decimals;
			_min      = uom.Min;
			// Bounds of magnitude 1e10 or more use "E" format instead of the type's format. For
			// example, 2.5e12 is shown as 2.500000E+012.
			if (Math.Abs(_min) < 1.0E+10)  // display not sci notation
			{
				this.lblMin.Text = string.Format(this.formatString, _min);
			}
			else                           // display = sci notation
			{
				this.lblMin.Text = _min.ToString("E");
			}
			_max      = uom.Max;
			if (Math.Abs(_max) < 1.0E+10)   // display not sci notation
			{
				this.lblMax.Text = string.Format(this.formatString, _max);
			}
			else                            // display = sci notation
			{
				this.lblMax.Text = _max.ToString("E");
			}
			this.lblUnits.Text = "";
			if(uom.Unit.Label != "")
				this.lblUnits.Text = "[" + uom.Unit.Label + "]";
			// Half of one displayed unit. With 2 decimals this is 10^-2 / 2 = 0.005.
			this.epsilon = Math.Pow(10d,-uom.Decimals)/2d;
			double d = Math.Round(_numValue.ToNumeric(), this._decimals);
			if (_numValue.IsInvalid) d = this._numType.UnitsOfMeasures[this._measureSystem].Invalid;
			if (_numValue.IsInvalid)
			{
				this.txtValue.Text = "Invalid";
			}
			else
				this.txtValue.Text   = string.Format(this.formatString, d);
			// Captured last, after the text has been formatted, so Escape and the Invalid box
			// restore exactly what _init displayed.
			this.m_dblEnterValue = _numValue.PresentationValue;
			this.m_strEnterValue = this.txtValue.Text;
		}

		private void FrmNumeric_Load(object sender, System.EventArgs e)
		{
			// Load recaptures the text in case it changed after construction.
			this.m_strEnterValue = this.txtValue.Text;
		}

		/// <summary>
		/// The Enter key and the OK button both reach this method.
		/// </summary>
		private void setValueBt_Click(object sender, System.EventArgs e)
		{
			if (this.pInRange())
			{
				double d;
				if (chkInvalid.Checked && this._numType.HasInvalid)
					d = _numValue.ToNumeric();
				else
					d = Double.Parse(this.txtValue.Text);

				d = Math.Round(d, this._decimals);
				// Keeps the entry value when the user accepted the rounded text unchanged, so OK
				// does not lose precision beyond the shown decimals.
				if (BaseConverter.DoubleEquals(d, this.m_dblEnterValue, this.epsilon))
					d = this.m_dblEnterValue;
				if (_numType != null)
					_numValue = this._numType.CreateValue(d, this._measureSystem);
				else
					_numValue = this._anaType.CreateValue(d, this._measureSystem);

				// The Invalid flag is set on the new value after creation, because CreateValue
				// receives only a number.
				if (chkInvalid.Checked && this._numType.HasInvalid)
					((NumericValue)_numValue).setIsInvalid(true);

				DialogResult = DialogResult.OK;
				Close();
			}
		}

		private void btnCancel_Click(object sender, System.EventArgs e)
		{
			DialogResult = DialogResult.Cancel;
			Close();
		}

		/// <summary>
		/// Enter runs the OK path only when OK is enabled. Escape restores the entry text. Every
		/// other character not explicitly accepted below is suppressed.
		/// </summary>
		private void txtValue_KeyPress(object sender, KeyPressEventArgs e)
		{
			char dsep = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator.ToCharArray()[0];
			int commaIndex	= this.txtValue.Text.IndexOf(dsep);
			int commaIndexe = this.txtValue.Text.ToUpper().IndexOf("E"); //GetExponent
			if (e.KeyChar == '\r')
			{
				if (this.btnOK.Enabled)
					this.setValueBt_Click(null, null);
				e.Handled = true;
				return;
			}
			if (e.KeyChar == (char)27)
			{
				txtValue.Text = m_strEnterValue;
				return;
			}
 
			// When all the text is selected, only backspace, digits and minus are passed through
			// as its replacement.
			if (this.txtValue.SelectedText.Length == this.txtValue.Text.Length)
			{
				if (e.KeyChar == '\b' || char.IsNumber(e.KeyChar) || e.KeyChar == '-')
					return;
				e.Handled = true;
			}
			if (char.IsDigit(e.KeyChar))
			{
				return;
			}
			switch (e.KeyChar) 
			{
				case 'E':
				case 'e':
					// One exponent marker is allowed, only after a digit, and it is forced to
					// upper case. For example, "12" followed by 'e' becomes "12E".
					if (commaIndexe < 0 && char.IsDigit(this.pGetLastChar(this.txtValue.Text)))
					{
						e.KeyChar = 'E';
						return;
					}
					else
						e.Handled = true;
					return;

				// A comma or dot is accepted only when it equals the culture's decimal separator,
				// none is present yet and the unit has decimals.
				case ',':
				case '.':
					//check if the char is the decimal separator
					if (e.KeyChar != dsep)
					{
						e.Handled = true;
						return;
					}
					//check fb comma is already
					//check if we have decimals
					if (commaIndex != -1 || this._decimals <= 0)
						e.Handled = true;
					return;
					
				case '\b':
					return;
					
				// A minus sign is accepted at the start of text that has no leading minus, or
				// directly after the exponent marker.
				case '-':

					if (this.txtValue.Text.Substring(0,1) != "-" && this.txtValue.SelectionStart == 0)
					{
						return;
					}
					if (this.txtValue.SelectionStart == commaIndexe + 1)
					{
						return;
					}
					e.Handled = true;
					return;

				default:
					e.Handled = true;
					return;
			}
		}

		private char pGetLastChar(string strText)
		{
			if (strText.Length > 0)
				return strText.ToCharArray()[strText.Length-1];
			else
				return '\0';
		}

		private void txtValue_TextChanged(object sender, System.EventArgs e)
		{
			this.btnOK.Enabled = pValidateNumber(txtValue.Text);		
		}

		private void chkInvalid_CheckedChanged(object sender, System.EventArgs e)
		{
			// Checking the box when the type has no Invalid value unchecks it again, which
			// re-enters this handler through the restore branch.
			if (!this.loading)
			{
				if (chkInvalid.Checked)	
				{
					if (this._numType.HasInvalid)
					{
						txtValue.Enabled = false;
						txtValue.Text = "Invalid";
						_numValue = (INumericValue)_numType.Invalid;
					}
					else
						chkInvalid.Checked = false;
				}
				else
				{
					// Restores the entry value as plain text, without the format string.
					txtValue.Text = this.m_dblEnterValue.ToString();
					txtValue.Enabled = true;
					this.txtValue.Focus();
					this.txtValue.SelectAll();
				}
			}			
		}
		#region IFormEditor Members

		public JALBERIO.Common.Types.IValue Value
		{
			get
			{
				return _numValue;
			}
			set
			{
				// Re-initialises the dialog from the value's own type.
				this._init(value.Type, value);
			}
		}

		public void ShowEditor()
		{
			this.ShowDialog();
		}
		/// <summary>
		/// Applies the new system to the current value and re-runs _init, which recomputes the
		/// bounds, units, format and text for that system.
		/// </summary>
		public UoM.MeasureSystem UnitsSystem
		{
			set
			{
				this._measureSystem = (UoM.eMeasureSystem)value;
				this._numValue.System = this._measureSystem;
				if (this._numType != null)
					this._init(this._numType, this._numValue);
				else
					this._init(this._anaType, this._numValue);
			}
		}
		
		/// <summary>
		/// Exposes the form's own DialogResult through the interface.
		/// </summary>
		DialogResult IFormEditor.DialogResult
		{
			get
			{
				return this.DialogResult;
			}
		}

		#endregion
		/// <summary>
		/// AcceptButton and CancelButton also map Enter and Escape at form level. The size is fixed
		/// by equal minimum and maximum sizes.
		/// </summary>
		private void InitializeComponent()
		{
			this.btnCancel = new System.Windows.Forms.Button();
			this.lblUnits = new System.Windows.Forms.Label();
			this.chkInvalid = new System.Windows.Forms.CheckBox();
			this.lblMax = new System.Windows.Forms.Label();
			this.Label4 = new System.Windows.Forms.Label();
			this.lblMin = new System.Windows.Forms.Label();
			this.Label2 = new System.Windows.Forms.Label();
			this.lblVarName = new System.Windows.Forms.Label();
			this.btnOK = new System.Windows.Forms.Button();
			this.txtValue = new System.Windows.Forms.TextBox();
			this.SuspendLayout();
			// 
			// btnCancel
			// 
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.Location = new System.Drawing.Point(188, 130);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new System.Drawing.Size(80, 24);
			this.btnCancel.TabIndex = 29;
			this.btnCancel.Text = "&Cancel";
			this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
			// 
			// lblUnits
			// 
			this.lblUnits.Font = new System.Drawing.Font("Verdana", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.lblUnits.Location = new System.Drawing.Point(172, 51);
			this.lblUnits.Name = "lblUnits";
			this.lblUnits.Size = new System.Drawing.Size(96, 23);
			this.lblUnits.TabIndex = 28;
			this.lblUnits.Text = "[ ]";
			// 
			// chkInvalid
			// 
			this.chkInvalid.Font = new System.Drawing.Font("Verdana", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.chkInvalid.Location = new System.Drawing.Point(12, 3);
			this.chkInvalid.Name = "chkInvalid";
			this.chkInvalid.Size = new System.Drawing.Size(184, 24);
			this.chkInvalid.TabIndex = 27;
			this.chkInvalid.Text = "Invalid";
			this.chkInvalid.CheckedChanged += new System.EventHandler(this.chkInvalid_CheckedChanged);
			// 
			// lblMax
			// 
			this.lblMax.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.lblMax.Location = new System.Drawing.Point(156, 99);
			this.lblMax.Name = "lblMax";
			this.lblMax.Size = new System.Drawing.Size(110, 24);
			this.lblMax.TabIndex = 26;
			this.lblMax.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// Label4
			// 
			this.Label4.BackColor = System.Drawing.Color.RoyalBlue;
			this.Label4.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.Label4.Font = new System.Drawing.Font("Verdana", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.Label4.ForeColor = System.Drawing.Color.White;
			this.Label4.Location = new System.Drawing.Point(156, 83);
			this.Label4.Name = "Label4";
			this.Label4.Size = new System.Drawing.Size(110, 16);
			this.Label4.TabIndex = 25;
			this.Label4.Text = "Max Value";
			this.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// lblMin
			// 
			this.lblMin.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.lblMin.Location = new System.Drawing.Point(12, 99);
			this.lblMin.Name = "lblMin";
			this.lblMin.Size = new System.Drawing.Size(110, 24);
			this.lblMin.TabIndex = 24;
			this.lblMin.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// Label2
			// 
			this.Label2.BackColor = System.Drawing.Color.RoyalBlue;
			this.Label2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.Label2.Font = new System.Drawing.Font("Verdana", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.Label2.ForeColor = System.Drawing.Color.White;
			this.Label2.Location = new System.Drawing.Point(12, 83);
			this.Label2.Name = "Label2";
			this.Label2.Size = new System.Drawing.Size(110, 16);
			this.Label2.TabIndex = 23;
			this.Label2.Text = "Min Value";
			this.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// lblVarName
			// 
			this.lblVarName.Font = new System.Drawing.Font("Verdana", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.lblVarName.Location = new System.Drawing.Point(12, 35);
			this.lblVarName.Name = "lblVarName";
			this.lblVarName.Size = new System.Drawing.Size(184, 16);
			this.lblVarName.TabIndex = 22;
			this.lblVarName.Text = "Value";
			// 
			// btnOK
			// 
			this.btnOK.Location = new System.Drawing.Point(94, 131);
			this.btnOK.Name = "btnOK";
			this.btnOK.Size = new System.Drawing.Size(88, 23);
			this.btnOK.TabIndex = 21;
			this.btnOK.Text = "&OK";
			this.btnOK.Click += new System.EventHandler(this.setValueBt_Click);
			// 
			// txtValue
			// 
			this.txtValue.Font = new System.Drawing.Font("Verdana", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.txtValue.Location = new System.Drawing.Point(12, 51);
			this.txtValue.Name = "txtValue";
			this.txtValue.Size = new System.Drawing.Size(154, 22);
			this.txtValue.TabIndex = 20;
			this.txtValue.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			this.txtValue.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txtValue_KeyPress);
			this.txtValue.TextChanged += new System.EventHandler(this.txtValue_TextChanged);
			// 
			// FrmNumeric
			// 
			this.AcceptButton = this.btnOK;
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.CancelButton = this.btnCancel;
			this.ClientSize = new System.Drawing.Size(269, 160);
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.lblUnits);
			this.Controls.Add(this.chkInvalid);
			this.Controls.Add(this.lblMax);
			this.Controls.Add(this.Label4);
			this.Controls.Add(this.lblMin);
			this.Controls.Add(this.Label2);
			this.Controls.Add(this.lblVarName);
			this.Controls.Add(this.btnOK);
			this.Controls.Add(this.txtValue);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
			this.MaximumSize = new System.Drawing.Size(275, 184);
			this.MinimumSize = new System.Drawing.Size(275, 184);
			this.Name = "FrmNumeric";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Edit Value";
			this.Load += new System.EventHandler(this.FrmNumeric_Load);
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		/// <summary>
		/// Set by _init and read by the OK handler.
		/// </summary>
		private double epsilon;
	}
}
