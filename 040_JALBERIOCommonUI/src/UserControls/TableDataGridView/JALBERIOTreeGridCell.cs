using System.Windows.Forms;
using System.Drawing;

using JALBERIO.Common.UI.Properties;
using JALBERIO.UI.UserControls.TableDataGridView;

namespace JALBERIO.Common.UI.UserControls.TableDataGridView
{
    /// <summary>
    /// This class represent a cell with tree style. Use this class to create cell for column in ActiveTreeView
    /// </summary>
    public class JALBERIOTreeGridCell : DataGridViewTextBoxCell
    {
        #region Private Constants

        //Place the expand/collapse icon at a horizontal offset of 20 * level
        private const int K_LEVEL_X_OFFSET = 20;

        #endregion Private Constants

        //Add a member to hold the image file to display along with the text in the cell.
        private Image m_oItemImage = null;

        /// <summary>
        /// Pixel offset from the top of the cell, applied only to the item image, not to the expand
        /// indicator or the text.
        /// </summary>
        private int m_nYoffset = 0;

        #region Public Constructors

        /// <summary>
        /// Constructor for JALBERIOTreeGridCell
        /// </summary>
        /// <param name="oImage">an object of Image represent the icon that will be displayed on left side of cell</param>
        public JALBERIOTreeGridCell(Image oImage)
        {
            m_oItemImage = oImage;
            m_nYoffset = 0;
        }
        /// <summary>
        /// Constructor for JALBERIOTreeGridCell
        /// </summary>
        /// <param name="oImage">an object of Image represent the icon that will be displayed on left side of cell</param>
        /// <param name="nYoffset">Offset of Image from the top side of cell</param>
        public JALBERIOTreeGridCell(Image oImage, int nYoffset)
        {
            m_oItemImage = oImage;
            m_nYoffset = nYoffset;
        }
        #endregion Public Constructors

        #region Private Methods

        /// <summary>
        /// The owning row must be a JALBERIOGridRow, or the cast throws InvalidCastException.
        /// RowIndex must be a real index, not -1.
        /// </summary>
        private JALBERIOGridRow pGetParent()
        {
            return ((JALBERIOGridRow)(this.DataGridView.Rows[this.RowIndex]));
        }

        #endregion Private Methods

        #region Public Methods

        /// <summary>
        /// Positions the editing control defined by the hosting cell.
        /// </summary>
        /// <param name="setLocation"></param>
        /// <param name="setSize"></param>
        /// <param name="cellBounds"></param>
        /// <param name="cellClip"></param>
        /// <param name="cellStyle"></param>
        /// <param name="singleVerticalBorderAdded"></param>
        /// <param name="singleHorizontalBorderAdded"></param>
        /// <param name="isFirstDisplayedColumn"></param>
        /// <param name="isFirstDisplayedRow"></param>
        public override void PositionEditingControl(
            bool setLocation,
            bool setSize,
            Rectangle cellBounds,
            Rectangle cellClip,
            DataGridViewCellStyle cellStyle,
            bool singleVerticalBorderAdded,
            bool singleHorizontalBorderAdded,
            bool isFirstDisplayedColumn,
            bool isFirstDisplayedRow)
        {


                int hlpMoveX = 0;

                JALBERIOGridRow parentRow = pGetParent();

                // The editor is shifted right by 20 px per indentation level, plus one
                // collapsed-icon width when the row has child nodes. Example: level 2 with a 16 px
                // icon gives 20 * 2 + 16 = 56 px.
                hlpMoveX = K_LEVEL_X_OFFSET * parentRow.IndentationLevel;

                //If the row can be expanded, offset to make room for it
                if (parentRow.ChildrenNodes != null)
                    hlpMoveX += Resources.img_collapsed.Width;

                Rectangle newCellBounds = new Rectangle(
                    cellBounds.X + hlpMoveX, cellBounds.Y,
                    cellBounds.Width - hlpMoveX, cellBounds.Height);

                base.PositionEditingControl(setLocation, setSize, newCellBounds, cellClip,
                cellStyle, singleVerticalBorderAdded,
                singleHorizontalBorderAdded, isFirstDisplayedColumn,
                isFirstDisplayedRow);
        }

        /// <summary>
        /// Override the Paint method to custom draw the expand icon and indentation level
        /// </summary>
        /// <param name="graphics"></param>
        /// <param name="clipBounds"></param>
        /// <param name="cellBounds"></param>
        /// <param name="rowIndex"></param>
        /// <param name="cellState"></param>
        /// <param name="value"></param>
        /// <param name="formattedValue"></param>
        /// <param name="errorText"></param>
        /// <param name="cellStyle"></param>
        /// <param name="advancedBorderStyle"></param>
        /// <param name="paintParts"></param>
        protected override void Paint(System.Drawing.Graphics graphics,
            System.Drawing.Rectangle clipBounds,
            System.Drawing.Rectangle cellBounds,
            int rowIndex, DataGridViewElementStates cellState,
            object value, object formattedValue, string errorText,
            DataGridViewCellStyle cellStyle,
            DataGridViewAdvancedBorderStyle advancedBorderStyle, DataGridViewPaintParts paintParts)
        {
            // Base painting gets an empty value, so background, borders and selection are drawn
            // without text. The text is drawn afterwards at the indented position.
            JALBERIOGridRow parentRow = pGetParent();

            int indentationlevel = parentRow.IndentationLevel;

            //Paint the cell with base class and without data
            base.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, "",
                "", errorText, cellStyle, advancedBorderStyle, paintParts);

            //Paint the cell with base class and without data
            base.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, "",
                "", errorText, cellStyle, advancedBorderStyle, paintParts);
            
            // The caller's clip is saved, and drawing is limited to this cell so indicator, image
            // and text stay inside it. The saved clip is restored at the end.
            Region region = graphics.Clip;
			using (Region cellRegion = new Region(cellBounds))
				graphics.Clip = cellRegion;
				
            //Determine and set up the data to display
            Image expandIndicator = null;
            // Parent.Expanded must be one of these three values. Otherwise expandIndicator stays
            // null and DrawImage throws.
            switch (parentRow.Expanded)
            {
                case ExpandedStatus.None: //No children
                    expandIndicator = Resources.img_spacer;
                    break;
                case ExpandedStatus.Collapsed: //Collapsed
                    expandIndicator = Resources.img_collapsed;
                    break;
                case ExpandedStatus.Expanded: //Expanded
                    expandIndicator = Resources.img_expanded;
                    break;
            }

            //Draw the appropriate indicator
            int newX = cellBounds.X + K_LEVEL_X_OFFSET * indentationlevel;
            graphics.DrawImage(expandIndicator, newX, cellBounds.Y);

            //Move past the indicator before drawing the actual cell text
            newX += expandIndicator.Width;

            if (m_oItemImage != null)
            {
                graphics.DrawImage(m_oItemImage, newX,cellBounds.Y+m_nYoffset);
                newX += m_oItemImage.Width;
            }
            // The text is drawn with the effective cell style, 5 px below the top edge. Example: level
            // 1 with a 16 px indicator and a 16 px item image starts the text at X + 20 + 16 + 16
            // = X + 52.
            if (value != null)
            {
                graphics.DrawString(value.ToString(),
                    cellStyle.Font,
                    new SolidBrush(cellStyle.ForeColor),
                    newX,
                    cellBounds.Y + 5);
            }

            graphics.Clip = region;
            region.Dispose();
        }

        /// <summary>
        /// Called when the cell is clicked on
        /// </summary>
        /// <param name="e"></param>
        protected override void OnClick(System.Windows.Forms.DataGridViewCellEventArgs e)
        {
            base.OnClick(e);
            // A click anywhere in the cell toggles the row once base handling is done.
            pGetParent().ToggleExpanded();
        }

        #endregion Public Methods

        #region Public Properties


        /// <summary>
        /// Image of the item
        /// </summary>
        public Image ItemImage
        {
            get { return m_oItemImage; }
            set { m_oItemImage = value; }
        }

        #endregion Public Properties
    }

}
