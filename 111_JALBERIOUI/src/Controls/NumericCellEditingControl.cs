/*
 * Provides a TextBox that a DataGridView uses as its editor for whole numbers and single-precision
 * numbers. SetValueType must be called first: it stores the type and builds the key whitelist that
 * OnKeyPress checks, refusing other characters and a second decimal separator or minus sign.
 * SetMinimumValue and SetMaximumValue supply the bounds that OnValidating uses, through
 * _IsValidValue, to parse and clamp the text before writing it to the grid's current cell.
 * OnTextChanged marks the cell dirty on every edit, and the IDataGridViewEditingControl members
 * tie the control to the grid.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel;

using System.Globalization;

namespace JALBERIO.UI.Controls
{
	//<creates a new TextBox, derived from TextBox
	internal class NumericCellEditingControl : TextBox, IDataGridViewEditingControl
	{
		DataGridView editingControlDataGridView;
		Cursor editingPanelCursor;
		bool editingControlValueChanged;
		bool repositionEditingControlOnValueChange;
		/// <summary>
		/// Stays -1 until the grid assigns the row through EditingControlRowIndex.
		/// </summary>
		int _rowIndx = -1;
		/// <summary>
		/// Both separators come from the culture that is current when the control is built, and the
		/// key filter uses each as a single character.
		/// </summary>
		string _decimalSep = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator;
		string _negativeSign = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NegativeSign;
		System.Type _valueType;
		object _maximumValue;
		object _minimumValue;
		/// <summary>
		/// Characters accepted besides digits; filled by _buildAllowedKeyChars.
		/// </summary>
		char[] _allowedKeys;


		public NumericCellEditingControl()
		{
		}

		/// <summary>
		/// Must run before any key press, since OnKeyPress reads the whitelist this builds.
		/// </summary>
		internal void SetValueType(System.Type valType)
		{
			_valueType = valType;
			_buildAllowedKeyChars(valType);
		}

		internal void SetMaximumValue(Object maxVal)
		{
			_maximumValue = maxVal;
		}

		internal void SetMinimumValue(Object minVal)
		{
			_minimumValue = minVal;
		}



		/// <summary>
		/// Captures the text and clamps it into the bounds. On success the clamped string replaces
		/// the text, the caret moves to its end and the grid's current cell receives the string. On
		/// failure the text stays as typed, and this method does not set e.Cancel. Example: for
		/// Int32 with bounds 0 and 100, "150" becomes "100".
		/// </summary>
		protected override void OnValidating(System.ComponentModel.CancelEventArgs e)
		{
			string strNvalue = this.Text;
			base.OnValidating(e);
			if (_IsValidValue(ref strNvalue))
			{
				this.Text = strNvalue;
				this.SelectionStart = strNvalue.Length;
				editingControlDataGridView.CurrentCell.Value = strNvalue;
			}
			return;
		}

		protected override void OnTextChanged(EventArgs e)
		{
			base.OnTextChanged(e);
			// Every text change counts as an edit, and the grid is told that the cell holds
			// uncommitted changes.
			this.editingControlValueChanged = true;
			if (this.editingControlDataGridView != null)
				this.editingControlDataGridView.NotifyCurrentCellDirty(true);
		}

		protected override void OnKeyPress(KeyPressEventArgs e)
		{
			// A key passes only if it is a digit or in _allowedKeys. A decimal separator or minus
			// sign is also refused when the text already contains one, wherever the caret is.
			// Setting Handled drops the character.
			base.OnKeyPress(e);

			// Allow only digits and Appropriate Keys
			if ((Char.IsDigit(e.KeyChar) || _IsAllowedChar(e.KeyChar)))
			{
				// Allow only 1 decimal point ('.') or negative sign
				if ((e.KeyChar == Convert.ToChar(_decimalSep) && this.Text.Contains(_decimalSep)) ||
				   (e.KeyChar == Convert.ToChar(_negativeSign) && this.Text.Contains(_negativeSign)))
				{
					// Do not Process the Input
					e.Handled = true;
					return;
				}
			}
			else
			{
				// Do not Process the Input
				e.Handled = true;
				return;
			}
		}
		/// <summary>
		/// Reads the _valueType field rather than its argument; SetValueType assigns that field
		/// just before the call. Signed integers allow backspace and the minus sign, Single adds
		/// the decimal separator, and unsigned types allow only backspace. Any other type code
		/// leaves _allowedKeys as it was.
		/// </summary>
		private void _buildAllowedKeyChars(System.Type valType)
		{
			// make sure value type is a number type
			TypeCode valTypeCode = System.Type.GetTypeCode(_valueType);
			switch (valTypeCode)
			{
				case TypeCode.Int16:
				case TypeCode.Int32:
				case TypeCode.Int64:
					_allowedKeys = new char[] { '\b', Convert.ToChar(_negativeSign) };
					break;
				case TypeCode.Single:
					_allowedKeys = new char[] { '\b', Convert.ToChar(_negativeSign), Convert.ToChar(_decimalSep) };
					break;
				case TypeCode.UInt16:
				case TypeCode.UInt32:
				case TypeCode.UInt64:
					_allowedKeys = new char[] { '\b' };
					break;
			}
		}

		/// <summary>
		/// Linear scan of the whitelist. Backspace is in every list, so OnKeyPress does not swallow
		/// deletions.
		/// </summary>
		private bool _IsAllowedChar(char keyChar)
		{
			for (int indx = 0; indx < _allowedKeys.Length; indx++)
			{
				if (_allowedKeys[indx] == keyChar)
					return true;
			}
			return false;
		}

		/// <summary>
		/// Parses val as _valueType, clamps it to the bounds and writes the result back through the
		/// ref parameter. Returns false when either bound is null, when the type is not one of the
		/// seven handled, or when any Convert call throws. For example, "" or "abc" give a format
		/// error and "-5" for UInt16 gives an overflow; both are caught. Single parsing follows the
		/// current culture.
		/// </summary>
		private bool _IsValidValue(ref string val)
		{
			TypeCode valTypeCode = System.Type.GetTypeCode(_valueType);
			bool isValidValue = false;
			if (_maximumValue == null || _minimumValue == null)
				return false;
			try
			{
				switch (valTypeCode)
				{
					case TypeCode.Single:
						Single inptVal = Convert.ToSingle(val);
						Single maxVal = Convert.ToSingle(_maximumValue);
						Single minVal = Convert.ToSingle(_minimumValue);
						// Example with bounds 0 and 10: 12.5 becomes "10", -1 becomes "0", and
						// 3.25 stays "3.25" after re-formatting.
						if (inptVal > maxVal)
							val = maxVal.ToString();
						else if (inptVal < minVal)
							val = minVal.ToString();
						else
							val = inptVal.ToString();
						isValidValue = true;
						break;
					case TypeCode.Int16:
						Int16 int16Val = Convert.ToInt16(val);
						Int16 maxInt16Val = Convert.ToInt16(_maximumValue);
						Int16 minInt16Val = Convert.ToInt16(_minimumValue);
						if (int16Val > maxInt16Val)
							val = maxInt16Val.ToString();
						else if (int16Val < minInt16Val)
							val = minInt16Val.ToString();
						else
							val = int16Val.ToString();
						isValidValue = true;
						break;
					case TypeCode.Int32:
						Int32 int32Val = Convert.ToInt32(val);
						Int32 maxint32Val = Convert.ToInt32(_maximumValue);
						Int32 minint32Val = Convert.ToInt32(_minimumValue);
						if (int32Val > maxint32Val)
							val = maxint32Val.ToString();
						else if (int32Val < minint32Val)
							val = minint32Val.ToString();
						else
							val = int32Val.ToString();
						isValidValue = true;
						break;
					case TypeCode.Int64:
						Int64 int64Val = Convert.ToInt64(val);
						Int64 maxint64Val = Convert.ToInt64(_maximumValue);
						Int64 minint64Val = Convert.ToInt64(_minimumValue);
						if (int64Val > maxint64Val)
							val = maxint64Val.ToString();
						else if (int64Val < minint64Val)
							val = minint64Val.ToString();
						else
							val = int64Val.ToString();
						isValidValue = true;
						break;
					case TypeCode.UInt16:
						UInt16 Uint16Val = Convert.ToUInt16(val);
						UInt16 maxUint16Val = Convert.ToUInt16(_maximumValue);
						UInt16 minUint16Val = Convert.ToUInt16(_minimumValue);
						if (Uint16Val > maxUint16Val)
							val = maxUint16Val.ToString();
						else if (Uint16Val < minUint16Val)
							val = minUint16Val.ToString();
						else
							val = Uint16Val.ToString();
						isValidValue = true;
						break;
					case TypeCode.UInt32:
						UInt32 Uint32Val = Convert.ToUInt32(val);
						UInt32 maxUint32Val = Convert.ToUInt32(_maximumValue);
						UInt32 minUint32Val = Convert.ToUInt32(_minimumValue);
						if (Uint32Val > maxUint32Val)
							val = maxUint32Val.ToString();
						else if (Uint32Val < minUint32Val)
							val = minUint32Val.ToString();
						else
							val = Uint32Val.ToString();
						isValidValue = true;
						break;
					case TypeCode.UInt64:
						UInt64 Uint64Val = Convert.ToUInt64(val);
						UInt64 maxUint64Val = Convert.ToUInt64(_maximumValue);
						UInt64 minUint64Val = Convert.ToUInt64(_minimumValue);
						if (Uint64Val > maxUint64Val)
							val = maxUint64Val.ToString();
						else if (Uint64Val < minUint64Val)
							val = minUint64Val.ToString();
						else
							val = Uint64Val.ToString();
						isValidValue = true;
						break;
					default:
						isValidValue = false;
						break;
				}
			}
			catch (System.Exception)
			{
				isValidValue = false;
			}
			return isValidValue;
		}


		#region IDataGridViewEditingControl Members

		/// <summary>
		/// Copies the font and colours from the cell style and reduces the nine alignments to their
		/// horizontal part; NotSet leaves TextAlign unchanged.
		/// </summary>
		public void ApplyCellStyleToEditingControl(DataGridViewCellStyle dataGridViewCellStyle)
		{
			this.Font = dataGridViewCellStyle.Font;
			this.BackColor = dataGridViewCellStyle.BackColor;
			this.ForeColor = dataGridViewCellStyle.ForeColor;
			switch (dataGridViewCellStyle.Alignment)
			{
				case DataGridViewContentAlignment.MiddleCenter:
				case DataGridViewContentAlignment.BottomCenter:
				case DataGridViewContentAlignment.TopCenter:
					TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
					break;

				case DataGridViewContentAlignment.MiddleLeft:
				case DataGridViewContentAlignment.TopLeft:
				case DataGridViewContentAlignment.BottomLeft:
					TextAlign = System.Windows.Forms.HorizontalAlignment.Left;
					break;
				case DataGridViewContentAlignment.MiddleRight:
				case DataGridViewContentAlignment.TopRight:
				case DataGridViewContentAlignment.BottomRight:
					TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
					break;
			}
		}

		public DataGridView EditingControlDataGridView
		{
			get { return this.editingControlDataGridView; }
			set { this.editingControlDataGridView = value; }
		}

		public object EditingControlFormattedValue
		{
			get { return this.Text; }
			// The grid must pass a string or null here; the cast throws on any other type.
			set { this.Text = (string)value; }
		}

		public int EditingControlRowIndex
		{
			get { return _rowIndx; }
			set { _rowIndx = value; }
		}

		public bool EditingControlValueChanged
		{
			get { return this.editingControlValueChanged; }
			set { this.editingControlValueChanged = value; }
		}

		public bool EditingControlWantsInputKey(Keys keyData, bool dataGridViewWantsInputKey)
		{
			// The editor claims every key but Enter, Escape and Tab, so the grid does not handle
			// arrows while editing.
			Keys keyCode = keyData & Keys.KeyCode;
			if (keyCode == Keys.Enter || keyCode == Keys.Escape || keyCode == Keys.Tab)
			{
				return false;
			}
			return true;
		}

		public Cursor EditingPanelCursor
		{
			get { return this.editingPanelCursor; }
		}

		public object GetEditingControlFormattedValue(DataGridViewDataErrorContexts context)
		{
			return this.EditingControlFormattedValue;
		}

		/// <summary>
		/// Clearing the flag means a new edit session starts unchanged until OnTextChanged sets it
		/// again.
		/// </summary>
		public void PrepareEditingControlForEdit(bool selectAll)
		{
			this.Focus();
			if (selectAll)
			{
				this.SelectAll();
			}
			this.editingControlValueChanged = false;
		}

		public bool RepositionEditingControlOnValueChange
		{
			get { return this.repositionEditingControlOnValueChange; }
		}

		#endregion

	}
}
