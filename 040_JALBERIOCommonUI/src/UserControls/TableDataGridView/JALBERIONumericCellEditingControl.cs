/*
 * Provides the text box that a DataGridView hosts while a numeric cell is being edited; it filters
 * keystrokes and clamps the typed number to limits. The owning cell calls SetValueType,
 * SetMaximumValue and SetMinimumValue from its InitializeEditingControl, and those settings are
 * read only when the control validates. OnKeyPress lets through only digits, backspace and one
 * each of the culture's decimal separator and negative sign. OnValidating then passes the text to
 * _IsValidValue, which parses it as the configured type and clamps it; on success it writes the
 * normalized text back to the box and to the grid's current cell. The remaining members implement
 * IDataGridViewEditingControl and expose the raw text as the formatted value.
 */
#region Usings
using System;
using System.Windows.Forms;

#endregion Usings

namespace JALBERIO.Common.UI.UserControls.TableDataGridView
{
    /// <summary>
    /// Clase que representa el control de edición de una celda numérica.
    /// </summary>
    internal class JALBERIONumericCellEditingControl : TextBox , IDataGridViewEditingControl
    {
        /// <summary>
        /// The grid assigns this through EditingControlDataGridView. It must be set before the
        /// control validates, because OnValidating writes to its CurrentCell.
        /// </summary>
        private DataGridView editingControlDataGridView = null;
        private Cursor editingPanelCursor = null;
        private bool editingControlValueChanged = false;
        /// <summary>
        /// Returned by RepositionEditingControlOnValueChange and kept false, so the grid does not
        /// move or resize the box as the text changes.
        /// </summary>
        private bool repositionEditingControlOnValueChange = false;
        /// <summary>
        /// Stays -1 until the grid assigns the row being edited.
        /// </summary>
        private int _rowIndx = -1;
        /// <summary>
        /// Selects the conversion branch in _IsValidValue. A null type gives TypeCode.Empty, which
        /// falls to the default branch and rejects every value.
        /// </summary>
        private Type _valueType;
        /// <summary>
        /// Both limits are boxed and are converted to the value type on every validation. A limit
        /// that cannot convert to that type makes the conversion throw, and the value is then
        /// rejected.
        /// </summary>
        private object _maximumValue;
        private object _minimumValue;
        /// <summary>
        /// Both strings are read from the current culture when the instance is created. OnKeyPress
        /// turns each into a char with Convert.ToChar, which needs a one-character string.
        /// </summary>
        private string _decimalSep = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator;
        private string _negativeSign = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NegativeSign;

        /// <summary>
        /// Constructor de la clase <see cref="JALBERIONumericCellEditingControl"/>
        /// </summary>	
        public JALBERIONumericCellEditingControl()
        {

        }
        /// <summary>
        /// Método que establece el tipo de valor de la celda
        /// </summary>
        /// <param name="valType"></param>
        internal void SetValueType(Type valType)
        {
            // The owning cell calls this each time editing starts, after the base initialization
            // has set Text. It takes effect at the next validation.
            _valueType = valType;
        }
         /// <summary>
        /// Método que establece el valor máximo de la celda
        /// </summary>
        /// <param name="maxVal"></param>
        internal void SetMaximumValue(object maxVal)
        {
            _maximumValue = maxVal;
        }
        /// <summary>
        /// Método que establece el valor mínimo de la celda
        /// </summary>
        /// <param name="minVal"></param>
        internal void SetMinimumValue(object minVal)
        {
            _minimumValue = minVal;
        }

        protected override void OnValidating(System.ComponentModel.CancelEventArgs e)
        {
            // Text is captured before base.OnValidating raises the Validating event, so the value
            // checked is the one present before any handler runs.
            string val = Text;

            base.OnValidating(e);

            // On success val holds the clamped, normalized text. For example, an Int32 cell with
            // maximum 100 turns "250" into "100". On failure the box and the cell keep their
            // contents, and this method does not set e.Cancel.
            if (_IsValidValue(ref val))
            {
                Text = val;
                // Replacing Text moves the caret, so it is put back at the end of the new text.
                SelectionStart = val.Length;
                // The clamped text is stored as the cell's Value as a string, not as a number.
                editingControlDataGridView.CurrentCell.Value = val;
            }
        }

        protected override void OnKeyPress(KeyPressEventArgs e)
        {
           // The base runs first, so KeyPress handlers see every key before the filter marks
           // rejected ones as Handled.
           base.OnKeyPress(e);

           // Setting Handled drops the character. Letters, spaces and the group separator are all
           // refused here, while backspace (Keys.Back, char 8) is allowed so deletion still works.
           if (!(Char.IsDigit(e.KeyChar) || e.KeyChar == (char)Keys.Back ||
               e.KeyChar == Convert.ToChar(_decimalSep) || e.KeyChar == Convert.ToChar(_negativeSign)) )
           {
               e.Handled = true;
           }
           else
           {
               // A second separator or sign is refused if the text already has one anywhere.
               // Position is not checked, so "12-" passes here and is rejected only when it fails
               // to parse at validation.
               if ((e.KeyChar == Convert.ToChar(_decimalSep) && Text.Contains(_decimalSep)) ||
                   (e.KeyChar == Convert.ToChar(_negativeSign) && Text.Contains(_negativeSign)))
               {
                   e.Handled = true;
               }
           }
        }

        private bool _IsValidValue(ref string val)
        {
            // Seven types are handled: Single, Int16, Int32, Int64, UInt16, UInt32 and UInt64. Any
            // other type code, including Double, Decimal, Byte or a null type, returns false.
            TypeCode typeCode = Type.GetTypeCode(_valueType);
            bool valid= false;

            try
            {
                switch (typeCode)
                {
                    case TypeCode.Single:
                        {
                            Single vl = Convert.ToSingle(val);
                            Single maxVal = Convert.ToSingle(_maximumValue);
                            Single minVal = Convert.ToSingle(_minimumValue);
                            // Each branch clamps the same way. With min 0 and max 50, "75" becomes
                            // "50", "-3" becomes "0" and "007" becomes "7", because an in-range
                            // value is rewritten through ToString.
                            if (vl > maxVal)
                            {
                                val = maxVal.ToString();
                            }
                            else
                            {
                                if (vl < minVal)
                                {
                                    val = minVal.ToString();
                                }
                                else
                                {
                                    // Single values are also rewritten through ToString. For
                                    // example, "2.50" becomes "2.5" in a culture whose decimal
                                    // separator is a point.
                                    val = vl.ToString();
                                }
                            }
                            valid = true;
                            break;
                        }
                    case TypeCode.Int16:
                        {
                            // A number beyond Int16's range, such as "40000", throws
                            // OverflowException in the parse itself, so it is rejected rather than
                            // clamped to the maximum.
                            Int16 vl = Convert.ToInt16(val);
                            Int16 maxVal = Convert.ToInt16(_maximumValue);
                            Int16 minVal = Convert.ToInt16(_minimumValue);
                            if (vl > maxVal)
                            {
                                val = maxVal.ToString();
                            }
                            else
                            {
                                if (vl < minVal)
                                {
                                    val = minVal.ToString();
                                }
                                else
                                {
                                    val = vl.ToString();
                                }
                            }
                            valid = true;
                            break;
                        }
                    case TypeCode.Int32:
                        {
                            Int32 vl = Convert.ToInt32(val);
                            Int32 maxVal = Convert.ToInt32(_maximumValue);
                            Int32 minVal = Convert.ToInt32(_minimumValue);
                            if (vl > maxVal)
                            {
                                val = maxVal.ToString();
                            }
                            else
                            {
                                if (vl < minVal)
                                {
                                    val = minVal.ToString();
                                }
                                else
                                {
                                    val = vl.ToString();
                                }
                            }
                            valid = true;
                            break;
                        }
                    case TypeCode.Int64:
                        {
                            Int64 vl = Convert.ToInt64(val);
                            Int64 maxVal = Convert.ToInt64(_maximumValue);
                            Int64 minVal = Convert.ToInt64(_minimumValue);
                            if (vl > maxVal)
                            {
                                val = maxVal.ToString();
                            }
                            else
                            {
                                if (vl < minVal)
                                {
                                    val = minVal.ToString();
                                }
                                else
                                {
                                    val = vl.ToString();
                                }
                            }
                            valid = true;
                            break;
                        }
                    case TypeCode.UInt16:
                        {
                            // For unsigned types, negative text such as "-5" throws
                            // OverflowException and is rejected, even though OnKeyPress let the
                            // sign through.
                            UInt16 vl = Convert.ToUInt16(val);
                            UInt16 maxVal = Convert.ToUInt16(_maximumValue);
                            UInt16 minVal = Convert.ToUInt16(_minimumValue);
                            if (vl > maxVal)
                            {
                                val = maxVal.ToString();
                            }
                            else
                            {
                                if (vl < minVal)
                                {
                                    val = minVal.ToString();
                                }
                                else
                                {
                                    val = vl.ToString();
                                }
                            }
                            valid = true;
                            break;
                        }
                    case TypeCode.UInt32:
                        {
                            UInt32 vl = Convert.ToUInt32(val);
                            UInt32 maxVal = Convert.ToUInt32(_maximumValue);
                            UInt32 minVal = Convert.ToUInt32(_minimumValue);
                            if (vl > maxVal)
                            {
                                val = maxVal.ToString();
                            }
                            else
                            {
                                if (vl < minVal)
                                {
                                    val = minVal.ToString();
                                }
                                else
                                {
                                    val = vl.ToString();
                                }
                            }
                            valid = true;
                            break;
                        }
                    case TypeCode.UInt64:
                        {
                            UInt64 vl = Convert.ToUInt64(val);
                            UInt64 maxVal = Convert.ToUInt64(_maximumValue);
                            UInt64 minVal = Convert.ToUInt64(_minimumValue);
                            if (vl > maxVal)
                            {
                                val = maxVal.ToString();
                            }
                            else
                            {
                                if (vl < minVal)
                                {
                                    val = minVal.ToString();
                                }
                                else
                                {
                                    val = vl.ToString();
                                }
                            }
                            valid = true;
                            break;
                        }
                    default : 
                        // Unlisted types leave val untouched, so the box keeps whatever was typed.
                        valid = false;
                        break;
                }
            }
            catch (Exception)
            {
                // Empty text, text that does not parse and out-of-range input all end here. val is
                // unchanged because each branch assigns it only after every conversion has
                // succeeded.
                valid = false;
            }

            return valid;
        }

        #region IDataGridViewEditingControl Members

        public void ApplyCellStyleToEditingControl(DataGridViewCellStyle dataGridViewCellStyle)
        {
            // Only the font, the colors and the alignment are copied from the cell style.
            this.Font = dataGridViewCellStyle.Font;
            this.BackColor = dataGridViewCellStyle.BackColor;
            this.ForeColor = dataGridViewCellStyle.ForeColor;
            // Only the horizontal part of the alignment matters. NotSet matches no case and leaves
            // TextAlign as it was.
            switch (dataGridViewCellStyle.Alignment)
            {
                case DataGridViewContentAlignment.TopCenter:
                case DataGridViewContentAlignment.MiddleCenter:
                case DataGridViewContentAlignment.BottomCenter:
                    {
                        this.TextAlign = HorizontalAlignment.Center;
                        break;
                    }
                case DataGridViewContentAlignment.TopLeft:
                case DataGridViewContentAlignment.MiddleLeft:
                case DataGridViewContentAlignment.BottomLeft:
                    {
                        this.TextAlign = HorizontalAlignment.Left;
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
                return this.editingControlDataGridView;
            }
            set
            {
                this.editingControlDataGridView = value;
            }
        }

        public object EditingControlFormattedValue
        {
            get
            {
                // The formatted value is the raw text. The setter casts, so a value that is not a
                // string throws InvalidCastException.
                return this.Text;
            }
            set
            {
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

        public bool EditingControlValueChanged
        {
            get
            {
                return this.editingControlValueChanged;
            }
            set
            {
                this.editingControlValueChanged = value;
            }
        }

        /// <summary>
        /// Claims every key except Enter, Escape and Tab for the editor, so keys such as the arrows,
        /// Home and End act inside the text instead of moving the grid's current cell.
        /// </summary>
        public bool EditingControlWantsInputKey(Keys keyData, bool dataGridViewWantsInputKey)
        {
            // Masking with Keys.KeyCode drops the modifier bits, so Shift+Tab and Ctrl+Enter are
            // also left to the grid.
            Keys keyCode = keyData & Keys.KeyCode;
            if (keyCode == Keys.Enter || keyCode == Keys.Escape || keyCode == Keys.Tab)
            {
                return false;
            }
            return true;
        }

        public Cursor EditingPanelCursor
        {
            get
            {
                return this.editingPanelCursor;
            }
        }

        public object GetEditingControlFormattedValue(DataGridViewDataErrorContexts context)
        {
            // The context is ignored; formatting, parsing and commit all get the same text.
            return EditingControlFormattedValue;
        }

        public void PrepareEditingControlForEdit(bool selectAll)
        {
            // The box takes focus before the selection, so the highlighted text is visible at
            // once.
            Focus();

            if (selectAll)
            {
                this.SelectAll();
            }
            // Each edit session starts as unchanged, whatever the previous session left in the
            // flag.
            this.editingControlValueChanged = false;
        }

        public bool RepositionEditingControlOnValueChange
        {
            get
            {
                // Always false, because nothing in this class changes the field.
                return this.repositionEditingControlOnValueChange;            
            }
        }

        #endregion IDataGridViewEditingControl Members
    }
}
