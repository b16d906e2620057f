/*
 * A text-box cell that also draws a two-state check box at its left edge, with the painted text
 * and the editor pushed right to leave room for it. The box shows CheckBoxValue, where 0 is
 * unchecked and 1 is checked. Setting that value while the cell is in a grid makes the cell
 * read-only, and in this class only a click right of the box clears that flag again. When built
 * with a value Type, the cell edits through NumericCellEditingControl and hands that control the
 * range and type once the grid has created it; otherwise it edits as a plain text box.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms.VisualStyles;

namespace JALBERIO.UI.DataGridViewCells
{
    public class DataGridViewAdvancedCheckBoxCell : DataGridViewTextBoxCell
    {
        /// <summary>
        /// Box geometry in pixels: 15 + 5 + 2 = 22 is the editor's left inset, and 15 + 5 = 20 is
        /// the painted text's left padding.
        /// </summary>
        private const int CHECK_WIDTH = 15;
        private const int CHECK_HEIGHT = 14;
        private const int CHECK_X_OFFSET = 5;        
        private const int EDITING_CNTRL_OFFSET = 2;

        /// <summary>
        /// _setCheckBoxState maps this value to the drawn state.
        /// </summary>
        private int _checkBoxValue;
        private Type _valueType;

        /// <summary>
        /// Numeric is chosen only by the Type constructor.
        /// </summary>
        private enum EditingControlType { Numeric, String }
        private EditingControlType _editingType = EditingControlType.String;
        /// <summary>
        /// Clicks at an X below 17 count as clicks on the box and leave the cell read-only.
        /// </summary>
        private int _checkXPosition = (CHECK_WIDTH + EDITING_CNTRL_OFFSET);
        private CheckBoxState _checkBoxState = System.Windows.Forms.VisualStyles.CheckBoxState.UncheckedNormal;

        /// <summary>
        /// The default editor range is that of a short, -32768 to 32767, stored as boxed objects;
        /// any object may be set, and it is passed on unchanged.
        /// </summary>
        private object _MaxValue = short.MaxValue;
        private object _MinValue = short.MinValue; 

        #region Constructors

        public DataGridViewAdvancedCheckBoxCell()
        {
            _editingType = EditingControlType.String;
        }

        public DataGridViewAdvancedCheckBoxCell(Type valueType)
        {
            _valueType = valueType;
            _editingType = EditingControlType.Numeric;
        }
        #endregion

        #region Properties
        public int CheckBoxValue
        {
            get { return _checkBoxValue; }
            set 
            {
                // Outside a grid, ReadOnly is left alone; inside one, each value change locks the
                // cell until the next click right of the box.
                if (this.DataGridView != null)
                {
                    this.ReadOnly = true;
                }

                _checkBoxValue = value;
                _setCheckBoxState();
            }
        }

        internal int CheckXPosition
        {
            get { return _checkXPosition; }
        }

        public object MaximumValue
        {
            get { return _MaxValue; }
            set { _MaxValue = value; }
        }

        public object MinimumValue
        {
            get { return _MinValue; }
            set { _MinValue = value; }
        }
        #endregion

        /// <summary>
        /// 0 and 1 are the only accepted values; any other value, such as 2 or -1, throws.
        /// </summary>
        private void _setCheckBoxState()
        {
            switch (_checkBoxValue)
            {
                case 0:
                    _checkBoxState = System.Windows.Forms.VisualStyles.CheckBoxState.UncheckedNormal;
                    break;
                case 1:
                    _checkBoxState = System.Windows.Forms.VisualStyles.CheckBoxState.CheckedNormal;
                    break;
                default:
                    throw new Exception("Value is not valid");
            }            
        }

        #region Override
        /// <summary>
        /// Numeric cells return the numeric editor type so the grid creates that control;
        /// InitializeEditingControl relies on this when it casts.
        /// </summary>
        public override Type EditType
        {
            get
            {
                if (_editingType == EditingControlType.Numeric)
                {
                    return typeof(Controls.NumericCellEditingControl);
                }
                else
                {
                    return base.EditType;
                }                
            }
        }

        /// <summary>
        /// These fields are copied so that clones, such as those made from a column's cell
        /// template, keep the numeric setup and the range.
        /// </summary>
        public override object Clone()
        {
            DataGridViewAdvancedCheckBoxCell cell = (DataGridViewAdvancedCheckBoxCell)base.Clone();
            cell._valueType = _valueType;
            cell._editingType = _editingType;
            cell._MaxValue = _MaxValue;
            cell._MinValue = _MinValue;
            return cell;
        }

        /// <summary>
        /// In numeric mode this is the Type given to the constructor; in string mode the text-box
        /// default applies.
        /// </summary>
        public override Type ValueType
        {
            get
            {
                if (_editingType == EditingControlType.Numeric)
                {
                    return _valueType;
                }
                else
                {
                    return base.ValueType;
                }                
            }
        }

        /// <summary>
        /// A click at or right of X 17 unlocks the cell before the base handler runs.
        /// </summary>
        protected override void OnMouseClick(DataGridViewCellMouseEventArgs e)
        {
            if (e.X >= _checkXPosition)
            {
                this.ReadOnly = false;
            }

            base.OnMouseClick(e);
        }

        public override void InitializeEditingControl(int rowIndex, object initialFormattedValue, DataGridViewCellStyle dataGridViewCellStyle)
        {
            // The base setup runs first; then the numeric editor gets the range and the value
            // type, which it cannot learn from the formatted value.
            base.InitializeEditingControl(rowIndex, initialFormattedValue, dataGridViewCellStyle);

            if (_editingType == EditingControlType.Numeric)
            {
                JALBERIO.UI.Controls.NumericCellEditingControl el = (Controls.NumericCellEditingControl) DataGridView.EditingControl;
                el.SetMaximumValue(this.MaximumValue);
                el.SetMinimumValue(this.MinimumValue);
                el.SetValueType(_valueType);
            } 
        }

        public override void PositionEditingControl(bool setLocation, bool setSize, Rectangle cellBounds, Rectangle cellClip, DataGridViewCellStyle cellStyle, bool singleVerticalBorderAdded, bool singleHorizontalBorderAdded, bool isFirstDisplayedColumn, bool isFirstDisplayedRow)
        {
            // Example: a cell at X 40 with width 100 gives an editor at X 62 with width 78, beside
            // the box. The same rectangle is passed as both the bounds and the clip.
            int offset = CHECK_WIDTH + CHECK_X_OFFSET + EDITING_CNTRL_OFFSET;
            Rectangle newBounds = new Rectangle(cellBounds.X + offset, cellBounds.Y, cellBounds.Width - offset, cellBounds.Height);
            base.PositionEditingControl(setLocation, setSize, newBounds, newBounds, cellStyle, singleVerticalBorderAdded, singleHorizontalBorderAdded, isFirstDisplayedColumn, isFirstDisplayedRow);
        }

        protected override void Paint(Graphics graphics, Rectangle clipBounds, Rectangle cellBounds, int rowIndex, DataGridViewElementStates cellState, object value, object formattedValue, string errorText, DataGridViewCellStyle cellStyle, DataGridViewAdvancedBorderStyle advancedBorderStyle, DataGridViewPaintParts paintParts)
        {
            // A left padding of 20 shifts the base-painted text past the box, while the other
            // padding sides are kept from the style.
            int offset = CHECK_WIDTH + CHECK_X_OFFSET;
            cellStyle.Padding = new Padding(offset, cellStyle.Padding.Top, cellStyle.Padding.Right, cellStyle.Padding.Bottom);
            
            base.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, value, formattedValue, errorText, cellStyle, advancedBorderStyle, paintParts);

            // Paint CheckBox
            int dy = (cellBounds.Height - CHECK_HEIGHT) / 2; // Y offset
            // dy centres the 14-pixel box, so a 22-pixel-high cell gives a dy of 4.
            int dx = cellBounds.X + CHECK_X_OFFSET; // X offset  
            Rectangle r = new Rectangle(dx, cellBounds.Y + dy, CHECK_WIDTH, cellBounds.Height);            

            // Drawn after base.Paint so the box sits on top of the painted background; the state
            // comes from the last CheckBoxValue that was set.
            CheckBoxRenderer.DrawCheckBox(graphics, r.Location, r, string.Empty, this.DataGridView.Font, false, _checkBoxState);                                    
        }
        #endregion
    }
}
