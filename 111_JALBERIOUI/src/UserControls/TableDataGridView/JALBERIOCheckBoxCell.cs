/*
 * Grid cell holding an int used as a 0/1 flag, painted as a centred check box instead of text. The
 * box shows only when CheckBoxVisible is set. ToggleValue flips the value only when the box is
 * both visible and Enabled, and it asks the grid to repaint the cell either way. Paint reads
 * this.Value instead of its value argument, so Value must hold a boxed int or the casts throw.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Design;
using System.Windows.Forms.Design;
using System.ComponentModel.Design;

namespace JALBERIO.UI.UserControls.TableDataGridView
{
    /// <summary>
    /// Text box cell that draws a centred check box holding an integer value.
    /// </summary>
    public class JALBERIOCheckBoxCell : DataGridViewTextBoxCell
    {
        private bool m_bCheckBoxVisible;
        /// <summary>
        /// Not set in the constructor, so it starts false and ToggleValue changes nothing until
        /// Enabled is turned on.
        /// </summary>
        private bool m_bEnabled;
        private bool m_bShowSelection;

        public JALBERIOCheckBoxCell()
        {
            this.ValueType = typeof(int);
            this.Value = 0;
            m_bCheckBoxVisible = false;
            m_bShowSelection = false;
        }

        public bool ShowSelection
        {
            set
            {
                m_bShowSelection = value;
            }
            get
            {
                return m_bShowSelection;
            }
        }

        public int ToggledValue
        {
            get
            {
                // Any non-zero value counts as checked, so 0 maps to 1 and every other value, such
                // as 5, maps to 0.
                if ((int)this.Value == 0)
                    return 1;
                else
                    return 0;
            }
        }

        public bool Enabled
        {
            get
            {
                return m_bEnabled;
            }
            set
            {
                m_bEnabled = value;
            }
        }

        public bool CheckBoxVisible
        {
            get
            {
                return m_bCheckBoxVisible;
            }
            set
            {
                m_bCheckBoxVisible = value;
            }
        }

        public void ToggleValue()
        {
            if (m_bCheckBoxVisible && m_bEnabled)
            {
                this.Value = this.ToggledValue;
            }
            // The repaint request runs even when the value did not change.
            DataGridViewRow parentRow = pGetParent();
            if (parentRow != null)
                parentRow.DataGridView.InvalidateCell(this);
        }

        private DataGridViewRow pGetParent()
        {
            // Returns null for a cell not yet placed in a grid, which makes ToggleValue skip the
            // repaint.
            if (DataGridView != null)
                return DataGridView.Rows[RowIndex];
            else
                return null;
        }
        

        protected override void Paint(Graphics graphics, Rectangle clipBounds, Rectangle cellBounds, int rowIndex,
            DataGridViewElementStates cellState, object value, object formattedValue, string errorText,
            DataGridViewCellStyle cellStyle, DataGridViewAdvancedBorderStyle advancedBorderStyle,
            DataGridViewPaintParts paintParts)
        {
            System.Windows.Forms.VisualStyles.CheckBoxState iDrawState = System.Windows.Forms.VisualStyles.CheckBoxState.UncheckedDisabled;

            if (m_bCheckBoxVisible)
            {
                // Empty strings as value and formatted value make the base class paint background,
                // border and selection without printing the number.
                base.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState,
                            "", "", errorText,
                           cellStyle, advancedBorderStyle, paintParts);

                if (Enabled)
                {
                    iDrawState = System.Windows.Forms.VisualStyles.CheckBoxState.UncheckedNormal;
                    if ((int)this.Value != 0)
                        iDrawState = System.Windows.Forms.VisualStyles.CheckBoxState.CheckedNormal;
                }
                else
                {
                    iDrawState = System.Windows.Forms.VisualStyles.CheckBoxState.UncheckedDisabled;
                    if ((int)this.Value != 0)
                        iDrawState = System.Windows.Forms.VisualStyles.CheckBoxState.CheckedDisabled;
                }

                // The -7 offsets centre the glyph on the cell's middle; a cell at (0,0) that is 40
                // wide and 20 high gets the box drawn at (13, 3).
                CheckBoxRenderer.DrawCheckBox(graphics, new Point(cellBounds.X + cellBounds.Width / 2 - 7,
                            cellBounds.Y + cellBounds.Height / 2 - 7), iDrawState);
            }
            else
            {
                // Null values leave the cell blank when the check box is hidden.
                base.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState,
                           null, null, errorText, cellStyle, advancedBorderStyle, paintParts);
            }
        }
    }
}
