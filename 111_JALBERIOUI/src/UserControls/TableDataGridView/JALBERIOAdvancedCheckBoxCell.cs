/*
 * Defines a grid text cell that draws a check box at its left edge and shifts its painted text and
 * its editing control to the right of that box. Building it with a value type switches it to
 * numeric mode, in which EditType, ValueType and InitializeEditingControl give the numeric editing
 * control its type and the MinimumValue and MaximumValue bounds; the parameterless constructor
 * keeps the inherited text editing. Setting CheckBoxValue to 0 or 1 chooses the drawn check box
 * state and, once the cell is in a grid, makes the cell read-only. A click at or right of the
 * check position clears ReadOnly so the grid can open the editor.
 */
#region Using Directives

using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Windows.Forms.VisualStyles;

#endregion

namespace JALBERIO.UI.UserControls.TableDataGridView
{
    #region JALBERIOAdvancedCheckBoxCell

    /// <summary>
    /// Represents a text cell with a two-state check box
    /// </summary>
    [System.Obsolete("Class 'JALBERIOAdvancedCheckBoxCell' is obsolete. Use JALBERIO.UI.Controls.DataGridViewAdvancedCheckBoxCell", true)]
    public class JALBERIOAdvancedCheckBoxCell : DataGridViewTextBoxCell
    {
        #region Implementation Details

        /// <summary>
        /// Both constructors overwrite this default; it decides the editor type, the value type and
        /// whether the numeric editor is set up.
        /// </summary>
        private EditingControlType _editingType = EditingControlType.String;
        /// <summary>
        /// These sizes set the layout: the box starts 5 pixels into the cell and is 15 wide, and
        /// the editor starts a further 2 pixels past its right edge.
        /// </summary>
        private const int CHECK_WIDTH = 15;
        private const int CHECK_HEIGHT = 14;
        private const int CHECK_X_OFFSET = 5;
        private const int EDITING_CNTRL_OFFSET = 2;

        /// <summary>
        /// The horizontal threshold, within the cell, at or beyond which a click makes the cell
        /// editable again.
        /// </summary>
        private int _checkXPosition = 17;
        private int _checkBoxValue;
        private CheckBoxState _checkBoxState = CheckBoxState.UncheckedNormal;
        private System.Type _valueType;
        /// <summary>
        /// The default bounds are the full range of a 16-bit signed integer, stored boxed as short
        /// and passed unchanged to the numeric editor.
        /// </summary>
        private object _MaxValue = (short)(32767);
        private object _MinValue = (short)(-32768);

        private enum EditingControlType
        {
            Numeric = 0,
            String = 1
        }

        #endregion

        #region Constructors

        /// <summary>
        /// Creates an instance of free text cell
        /// </summary>
        public JALBERIOAdvancedCheckBoxCell()
        {
            _editingType = EditingControlType.String;
        }

        /// <summary>
        /// Creates am instance of advanced numeric cell
        /// </summary>
        /// <param name="valueType">Desired value type</param>
        public JALBERIOAdvancedCheckBoxCell(System.Type valueType)
        {
            this._valueType = valueType;
            _editingType = EditingControlType.Numeric;
        }
        #endregion

        #region Properties

        /// <summary>
        /// Accepts only 0 (unchecked) or 1 (checked); any other value throws after it has already
        /// been stored in the field.
        /// </summary>
        public int CheckBoxValue
        {
            get
            { return _checkBoxValue; }
            set
            {
                if (this.DataGridView != null)
                {
                    // Makes the cell read-only whenever the box value is set in a grid; only a
                    // click past the check position clears this.
                    this.ReadOnly = true;

                }
                this._checkBoxValue = value;
                this._setCheckBoxState();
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

        #region Helper Methods

        /// <summary>
        /// Maps the stored value to the renderer state that Paint uses, so it must run after each
        /// change to the value.
        /// </summary>
        private void _setCheckBoxState()
        {
            switch (_checkBoxValue)
            {
                case 0:
                    {
                        this._checkBoxState = CheckBoxState.UncheckedNormal;
                        break;
                    }
                case 1:
                    {
                        this._checkBoxState = CheckBoxState.CheckedNormal;
                        break;
                    }
                default:
                    {
                        throw new Exception("Value is not valid");
                    }
            }
        }

        #endregion

        #region Overrided Methods

        /// <summary>
        /// In numeric mode this returns the numeric editing control type, so the grid creates that
        /// control when editing starts.
        /// </summary>
        public override Type EditType
        {
            get
            {
                if (this._editingType == EditingControlType.Numeric)
                {
                    return typeof(JALBERIONumericCellEditingControl);
                }
                else
                {
                    return base.EditType;
                }
            }
        }

        public override Type ValueType
        {
            get
            {
                if (this._editingType == EditingControlType.Numeric)
                {
                    return this._valueType;
                }
                else
                {
                    return base.ValueType;
                }
            }
        }

        /// <summary>
        /// Clicks left of the check position leave ReadOnly as it is, so clicking the box itself
        /// does not start an edit.
        /// </summary>
        protected override void OnMouseClick(DataGridViewCellMouseEventArgs e)
        {
            if (e.X >= this._checkXPosition)
                this.ReadOnly = false;
            base.OnMouseClick(e);
        }

        public override void InitializeEditingControl(int rowIndex, object initialFormattedValue, DataGridViewCellStyle dataGridViewCellStyle)
        {
            // The base call runs first so the grid's editing control exists before it is cast to
            // the numeric type and given its bounds and value type.
            base.InitializeEditingControl(rowIndex, initialFormattedValue, dataGridViewCellStyle);
            if (this._editingType == EditingControlType.Numeric)
            {
                JALBERIONumericCellEditingControl ctl = (JALBERIONumericCellEditingControl)this.DataGridView.EditingControl;
                ctl.SetMaximumValue(this.MaximumValue);
                ctl.SetMinimumValue(this.MinimumValue);
                ctl.SetValueType(this._valueType);
            }

        }

        public override void PositionEditingControl(bool setLocation, bool setSize, Rectangle cellBounds, Rectangle cellClip, DataGridViewCellStyle cellStyle, bool singleVerticalBorderAdded, bool singleHorizontalBorderAdded, bool isFirstDisplayedColumn, bool isFirstDisplayedRow)
        {
            //move editing cell a little
            int offset = CHECK_WIDTH + CHECK_X_OFFSET + EDITING_CNTRL_OFFSET;
            // With an offset of 22, a cell at X 100 and 80 wide gets an editor at X 122 that is 58
            // wide; the same rectangle is passed as the clip.
            Rectangle cellBounds2 = new Rectangle(cellBounds.X + offset, cellBounds.Y, cellBounds.Width - offset, cellBounds.Height);
            base.PositionEditingControl(setLocation, setSize, cellBounds2, cellBounds2, cellStyle, singleVerticalBorderAdded, singleHorizontalBorderAdded, isFirstDisplayedColumn, isFirstDisplayedRow);
        }

        /// <summary>
        /// Paint method for advanced check box cell
        /// </summary>
        protected override void Paint(Graphics graphics, Rectangle clipBounds, Rectangle cellBounds, int rowIndex, DataGridViewElementStates cellState, object value, object formattedValue, string errorText, DataGridViewCellStyle cellStyle, DataGridViewAdvancedBorderStyle advancedBorderStyle, DataGridViewPaintParts paintParts)
        {
            //reduce padding
            const int padding = CHECK_WIDTH + CHECK_X_OFFSET;
            // Replaces the style's left padding with 20 so the base text drawing starts to the
            // right of the box, keeping the other padding sides.
            cellStyle.Padding = new Padding(padding, cellStyle.Padding.Top,
                cellStyle.Padding.Right, cellStyle.Padding.Bottom);

            // The base paint runs first so the check box is drawn on top of the background and
            // text.
            base.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, value, formattedValue, errorText, cellStyle, advancedBorderStyle, paintParts);

            //draw check
            int vertDelta = (cellBounds.Height - CHECK_HEIGHT) / 2;
            int checkXPosition = cellBounds.X + CHECK_X_OFFSET;
            // With a cell height of 22, vertDelta is (22 - 14) / 2 = 4, so the box is drawn 5
            // pixels in from the left and 4 pixels down.
            Rectangle checkRectangle = new Rectangle(checkXPosition, cellBounds.Y + vertDelta, CHECK_WIDTH, cellBounds.Height);
            // No label is drawn and focus is false, so only the box glyph in the state chosen by
            // CheckBoxValue appears.
            CheckBoxRenderer.DrawCheckBox(graphics, checkRectangle.Location, checkRectangle, string.Empty, this.DataGridView.Font, false, this._checkBoxState);
        }

        #endregion
    }

    #endregion
}
