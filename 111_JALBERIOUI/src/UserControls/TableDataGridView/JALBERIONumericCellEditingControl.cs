/*
 * Hosts a TextBox as the numeric cell editor of a DataGridView by implementing
 * IDataGridViewEditingControl. Keystrokes are filtered in OnKeyPress to digits, backspace and at
 * most one each of the current culture's decimal separator and negative sign. When the control
 * validates, _IsValidValue parses the text as the type given to SetValueType and clamps it to the
 * bounds given to SetMinimumValue and SetMaximumValue. The clamped text is then written back to
 * the box and to the grid's current cell. The remaining members pass cell style, row index,
 * formatted value and the changed flag between the grid and the control.
 */
using System;
using System.Windows.Forms;
using System.Globalization;
namespace JALBERIO.UI.UserControls.TableDataGridView
{
    /// <summary>
    /// A text box that the grid uses while a numeric cell is being edited; its owner sets the value
    /// type and both bounds before an edit starts.
    /// </summary>
    class JALBERIONumericCellEditingControl : TextBox, IDataGridViewEditingControl
        {
        DataGridView editingControlDataGridView;
        Cursor editingPanelCursor;
        bool editingControlValueChanged;
        bool repositionEditingControlOnValueChange;
        /// <summary>
        /// Starts at -1 and stays there until the grid assigns a row through
        /// EditingControlRowIndex.
        /// </summary>
        private int _rowIndx = -1;
        /// <summary>
        /// Chooses the branch in _IsValidValue; if it is null, Type.GetTypeCode gives
        /// TypeCode.Empty, the default branch runs, and no value is ever accepted.
        /// </summary>
        private Type _valueType;
        /// <summary>
        /// Both bounds are read through Convert inside _IsValidValue, so they must be convertible
        /// to the value type; a null bound converts to zero.
        /// </summary>
        private object _maximumValue;
        private object _minimumValue;
        /// <summary>
        /// Both culture strings are read once, when the control is constructed, so a later change
        /// of the current culture is not picked up by this instance.
        /// </summary>
        private string _decimalSep = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator;
        private string _negativeSign = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NegativeSign;
        public JALBERIONumericCellEditingControl()
            {
            }
        internal void SetValueType(Type valType)
            {
            _valueType=valType;
            }
        internal void SetMaximumValue(object maxVal)
            {
            _maximumValue = maxVal;
            }
        internal void SetMinimumValue(object minVal)
            {
            _minimumValue = minVal;
            }
        /// <summary>
        /// Text is captured before base.OnValidating runs, so any Validating handler sees what the
        /// user typed.
        /// </summary>
        protected override void OnValidating(System.ComponentModel.CancelEventArgs e)
            {            
            string output = this.Text;
            base.OnValidating(e);
            // The text box and the cell are only rewritten when conversion succeeds; on failure
            // the typed text stays and e is left as base.OnValidating set it.
            if (_IsValidValue(ref output))
                {
                this.Text = output;
                // Moves the caret to the end, because replacing Text with a clamped value resets
                // the selection.
                this.SelectionStart=output.Length;
                // Needs EditingControlDataGridView to have been set by the grid, since it is
                // dereferenced here to reach the current cell.
                editingControlDataGridView.CurrentCell.Value = output;
                }            
            }
         
        protected override void OnKeyPress(System.Windows.Forms.KeyPressEventArgs e)
            {
            base.OnKeyPress(e);
            // Character 8 is backspace; it has to be let through or the user could not delete
            // text.
            if ((char.IsDigit(e.KeyChar) == true) || (e.KeyChar == (char)8) || (e.KeyChar == Convert.ToChar(_decimalSep)) || (e.KeyChar == Convert.ToChar(_negativeSign)))
                {
                // A second separator or sign is rejected when the text already holds one; with "."
                // as separator, pressing "." in "12.5" is swallowed while "125" accepts it.
                if (((e.KeyChar == Convert.ToChar(_decimalSep)) && (this.Text.Contains(_decimalSep) == true)) || ((e.KeyChar == Convert.ToChar(_negativeSign)) && (this.Text.Contains(_negativeSign) == true)))
                    {
                    e.Handled = true;
                    }
                }
            else
                {
                // Setting Handled stops the character from reaching the text box, so letters and
                // other symbols never appear.
                e.Handled = true;
                }
            }
        #region Private interface
        /// <summary>
        /// Converts val with Convert, which uses the current culture, and replaces val with the
        /// clamped result as text. Only Single, Int16, Int32, Int64, UInt16, UInt32 and UInt64 are
        /// handled; any other type code returns false. Example for Int32 with minimum 0 and maximum
        /// 100: "250" becomes "100", "-5" becomes "0", "42" stays "42", and all three return true.
        /// </summary>
        private bool _IsValidValue(ref string val)
            {
            TypeCode tpCod = Type.GetTypeCode(_valueType);
            bool converted = false;

            // A format or overflow error from any Convert call lands in the catch and returns
            // false; for example, an empty string, or "-5" when the type is UInt32.
            try
                {
                switch (tpCod)
                    {
                    // Each case follows the same three steps: parse, clamp against both bounds,
                    // then format the result back into val.
                    case TypeCode.Single:
                        {
                        float output, maxOutput, minOutput;
                        output = Convert.ToSingle(val);
                        maxOutput = Convert.ToSingle(_maximumValue);
                        minOutput = Convert.ToSingle(_minimumValue);
                        // The maximum is tested first, so if minimum exceeds maximum, a value
                        // above the maximum becomes the maximum even though it is also below the
                        // minimum.
                        if (output > maxOutput)
                            {
                            val = maxOutput.ToString();
                            }
                        else if (output < minOutput)
                            {
                            val = minOutput.ToString();
                            }
                        else
                            {
                            // Re-formatting a value that was in range also normalises it; for
                            // example, "007" becomes "7".
                            val = output.ToString();
                            }
                        converted = true;
                        }
                        break;
                    case TypeCode.Int16:
                        {
                        Int16 output, maxOutput, minOutput;
                        output = Convert.ToInt16(val);
                        maxOutput = Convert.ToInt16(_maximumValue);
                        minOutput = Convert.ToInt16(_minimumValue);
                        if (output > maxOutput)
                            {
                            val = maxOutput.ToString();
                            }
                        else if (output < minOutput)
                            {
                            val = minOutput.ToString();
                            }
                        else
                            {
                            val = output.ToString();
                            }
                        converted = true;
                        }
                        break;
                    case TypeCode.Int32:
                        {
                        Int32 output, maxOutput, minOutput;
                        output = Convert.ToInt32(val);
                        maxOutput = Convert.ToInt32(_maximumValue);
                        minOutput = Convert.ToInt32(_minimumValue);
                        if (output > maxOutput)
                            {
                            val = maxOutput.ToString();
                            }
                        else if (output < minOutput)
                            {
                            val = minOutput.ToString();
                            }
                        else
                            {
                            val = output.ToString();
                            }
                        converted = true;
                        }
                        break;
                    case TypeCode.Int64:
                        {
                        Int64 output, maxOutput, minOutput;
                        output = Convert.ToInt64(val);
                        maxOutput = Convert.ToInt64(_maximumValue);
                        minOutput = Convert.ToInt64(_minimumValue);
                        if (output > maxOutput)
                            {
                            val = maxOutput.ToString();
                            }
                        else if (output < minOutput)
                            {
                            val = minOutput.ToString();
                            }
                        else
                            {
                            val = output.ToString();
                            }
                        converted = true;
                        }
                        break;
                    case TypeCode.UInt16:
                        {
                        UInt16 output, maxOutput, minOutput;
                        output = Convert.ToUInt16(val);
                        maxOutput = Convert.ToUInt16(_maximumValue);
                        minOutput = Convert.ToUInt16(_minimumValue);
                        if (output > maxOutput)
                            {
                            val = maxOutput.ToString();
                            }
                        else if (output < minOutput)
                            {
                            val = minOutput.ToString();
                            }
                        else
                            {
                            val = output.ToString();
                            }
                        converted = true;
                        }
                        break;
                    case TypeCode.UInt32:
                        {
                        UInt32 output, maxOutput, minOutput;
                        output = Convert.ToUInt32(val);
                        maxOutput = Convert.ToUInt32(_maximumValue);
                        minOutput = Convert.ToUInt32(_minimumValue);
                        if (output > maxOutput)
                            {
                            val = maxOutput.ToString();
                            }
                        else if (output < minOutput)
                            {
                            val = minOutput.ToString();
                            }
                        else
                            {
                            val = output.ToString();
                            }
                        converted = true;
                        }
                        break;
                    case TypeCode.UInt64:
                        {
                        UInt64 output, maxOutput, minOutput;
                        // Unsigned branches cannot take a negative string; Convert throws
                        // OverflowException and the method returns false instead of clamping to
                        // the minimum.
                        output = Convert.ToUInt64(val);
                        maxOutput = Convert.ToUInt64(_maximumValue);
                        minOutput = Convert.ToUInt64(_minimumValue);
                        if (output > maxOutput)
                            {
                            val = maxOutput.ToString();
                            }
                        else if (output < minOutput)
                            {
                            val = minOutput.ToString();
                            }
                        else
                            {
                            val = output.ToString();
                            }
                        converted = true;
                        }
                        break;
                    default:
                        converted = false;
                        break;
                    }
                }
            catch (Exception)
                {
                converted = false;
                }
            return converted;
            }
        #endregion Private interface
        #region IDataGridViewEditingControl Members

        /// <summary>
        /// Copies font and colours from the cell style so the editor matches the cell it covers.
        /// </summary>
        public void ApplyCellStyleToEditingControl(DataGridViewCellStyle dataGridViewCellStyle)
            {
            this.Font = dataGridViewCellStyle.Font;
            this.BackColor = dataGridViewCellStyle.BackColor;
            this.ForeColor = dataGridViewCellStyle.ForeColor;
            
            // Maps the nine grid alignments onto the three TextBox alignments by their left,
            // centre or right column; NotSet matches no case and leaves TextAlign unchanged.
            switch (dataGridViewCellStyle.Alignment)
                {
                case DataGridViewContentAlignment.TopLeft: 
                case DataGridViewContentAlignment.MiddleLeft: 
                case DataGridViewContentAlignment.BottomLeft:
                {
                    this.TextAlign = HorizontalAlignment.Left;
                    break;
                    }
                case DataGridViewContentAlignment.TopCenter: 
                case DataGridViewContentAlignment.MiddleCenter: 
                case DataGridViewContentAlignment.BottomCenter:
                    {
                    this.TextAlign = HorizontalAlignment.Center;
                    break;
                    }
                case DataGridViewContentAlignment.TopRight: 
                case DataGridViewContentAlignment.MiddleRight: 
                case DataGridViewContentAlignment.BottomRight:
                    {
                    this.TextAlign = HorizontalAlignment.Right;
                    break;
                    }
                }

            }
        public DataGridView EditingControlDataGridView
            {
            get
                {
                return editingControlDataGridView;
                }
            set
                {
                editingControlDataGridView = value;
                }
            }

        /// <summary>
        /// The grid reads and writes the cell's formatted value through this property, so it is
        /// simply the text as typed.
        /// </summary>
        public object EditingControlFormattedValue
            {
            get
                {
                return this.Text;
                }
            set
                {
                // The cast throws InvalidCastException if the grid passes a non-string formatted
                // value.
                this.Text = (string)value;
                }
            }

        public int EditingControlRowIndex
            {
            get
                {
                return _rowIndx;
                }
            set
                {
                _rowIndx = value;
                }
            }

        /// <summary>
        /// The grid reads this flag to decide whether the cell value must be committed;
        /// PrepareEditingControlForEdit clears it at the start of each edit.
        /// </summary>
        public bool EditingControlValueChanged
            {
            get
                {
                return editingControlValueChanged;
                }
            set
                {
                editingControlValueChanged = value;
                }
            }

        /// <summary>
        /// Claims every key except Enter, Escape and Tab, so arrow keys, Home and End move inside the
        /// text instead of moving to another cell.
        /// </summary>
        public bool EditingControlWantsInputKey(System.Windows.Forms.Keys keyData, bool dataGridViewWantsInputKey)
            {
            // Masking off the modifier bits makes Shift+Tab or Ctrl+Enter compare equal to plain
            // Tab or Enter, so they still go back to the grid.
            System.Windows.Forms.Keys keyCode = keyData & System.Windows.Forms.Keys.KeyCode;
            if (keyCode == System.Windows.Forms.Keys.Enter || keyCode == System.Windows.Forms.Keys.Escape || keyCode == System.Windows.Forms.Keys.Tab)
                {
                return false;
                }
            return true;
            }

        /// <summary>
        /// Returns whatever editingPanelCursor holds; nothing in this class assigns it.
        /// </summary>
        public Cursor EditingPanelCursor
            {
            get
                {
                return editingPanelCursor;
                }
            }

        /// <summary>
        /// The context argument is ignored; every caller gets the same raw text.
        /// </summary>
        public object GetEditingControlFormattedValue(DataGridViewDataErrorContexts context)
            {
            return this.EditingControlFormattedValue;
            }

        /// <summary>
        /// Focus comes first so that SelectAll acts on the control that will receive the
        /// keystrokes.
        /// </summary>
        public void PrepareEditingControlForEdit(bool selectAll)
            {
            this.Focus();
            if (selectAll)
                {
                this.SelectAll();
                }
            // Cleared here so that a value loaded into the editor does not count as a user change.
            editingControlValueChanged = false;
            }

        /// <summary>
        /// Returns the field's default, false, since this class never sets it, so the grid does not
        /// reposition the editor when the value changes.
        /// </summary>
        public bool RepositionEditingControlOnValueChange
            {
            get
                {
                return repositionEditingControlOnValueChange;
                }
            }

        #endregion
        }
    }
