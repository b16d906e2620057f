using System;
using JALBERIO.UI.UserControls.TableDataGridView;
using System.Windows.Forms;
using System.Drawing;
using JALBERIO.FXBuilder.Plugins.Express.Server;


namespace JALBERIO.FXBuilder.Plugins.Express.UI.UserControls
{
    /// <summary>
    /// Base Grid template
    /// </summary>
    internal abstract class BaseGridModel : ITableModel
    {
        #region Internal Types

        //warning state, set when load service date and change value
        protected enum eWarningState { None, Warning, Error, };

        #endregion

        #region Members

        //2D table 
        protected JALBERIOGrid m_Grid;

        //the columns of table, set when inherit instance 
        private int m_ColumnCount;

        //column name, set when inherit instance 
        private string[] m_ColumnsHeaders;

        //column width, set when inherit instance 
        private int[] m_ColumnsWidth;

        //the joson file loaded in the application controller from database
        protected ExpressContext m_context;

        //warning icon
        protected Icon m_warningImage;

        //valid control(when it gets correct date) 
        protected Icon m_okImage;

        //error icon
        protected Icon m_errorImage;

        //check whether the data of grid is updating or not, because the data loaded from application controller from database 
        protected bool m_isUpdating;

        /// <summary>
        /// Left edge of the last column in pixels, taken as the sum of every width except the last,
        /// e.g. widths {100, 200, 24} give 300.
        /// </summary>
        private int m_lastColumLeftBorder;
        /// <summary>
        /// Grid width as it is when the model is built; it does not follow later resizing.
        /// </summary>
        private int m_gridWidth;

        #endregion

        #region Abstract Methods

        /// <summary>
        /// Get cell in the grid to create provider in JALBERIOGrid class
        /// </summary>
        /// <param name="oJALBERIOGridRow"></param>
        /// <param name="column"></param>
        /// <returns></returns>
        public abstract DataGridViewCell GetGridCell(JALBERIOGridRow oJALBERIOGridRow, int column);

        /// <summary>
        /// Get the value of cell in the grid to create provider in JALBERIOGrid class
        /// </summary>
        /// <param name="oJALBERIOGridRow"></param>
        /// <param name="column"></param>
        /// <returns></returns>
        public abstract Object GetValue(JALBERIOGridRow oJALBERIOGridRow, int column);

        #endregion

        #region Constructors

        /// <summary>
        /// Constructor, Base grid template load json configuration Data to create Base Grid
        /// </summary>
        /// <param name="oContext">the context of the connection to load data from database is a json class</param>
        /// <param name="oWrappedGrid">2d table</param>
        /// <param name="columns">the number of column</param>
        /// <param name="aColumnsHeaders">the column name</param>
        /// <param name="aColumnsWidth">width the column</param>
        public BaseGridModel(ExpressContext oContext, JALBERIOGrid oWrappedGrid, int columns, string[] aColumnsHeaders, int[] aColumnsWidth)
        {
            m_context = oContext;
            m_ColumnCount = columns;
            m_Grid = oWrappedGrid;
            m_ColumnsHeaders = aColumnsHeaders;
            m_ColumnsWidth = aColumnsWidth;

            //count the width of the last column maybe the status image column
            m_lastColumLeftBorder = 0;
            // The bound comes from aColumnsWidth.Length rather than columns, so the widths array
            // must be non-null and cover every column.
            for (int i = 0; i < aColumnsWidth.Length - 1; ++i)
            {
                m_lastColumLeftBorder += aColumnsWidth[i];
            }
            m_gridWidth = m_Grid.Width;

            //convert the image from the resource to the icon
            m_warningImage = Icon.FromHandle(Resource1.warning.GetHicon());
            // Each icon wraps a handle made by GetHicon; the same three icons are shared by all
            // rows of this model.
            m_okImage = Icon.FromHandle(Resource1.ok.GetHicon());
            m_errorImage = Icon.FromHandle(Resource1.error.GetHicon());

            //instance the object into the table control CustomGrid 
            m_Grid.TableModel = this;

            //Clear the grid
            m_Grid.RemoveAllRows();  
        }
        #endregion

        #region Protected

        /// <summary>
        /// set the inherit cell that show in the grid is enable  to accept  
        /// </summary>
        protected void SetEditableStyle(JALBERIOGridCellStyle style)
        {
            // Editable cells get a white background even when selected, unlike the default
            // WhiteSmoke read-only look.
            style.ReadOnly = false;
            style.BackColor = Color.White;
            style.SelectionBackColor = Color.White;
        }

       
        #endregion

        #region Public Properties

        /// <summary>
        /// check whether the control is updating or not.
        /// </summary>
        public bool IsUpdating
        {
            get
            {
                return m_isUpdating;
            }

        }

        /// <summary>
        /// count how many row in the 2D table
        /// </summary>
        internal int Rows
        {
            get
            {
                int rows = 0;
                // Returns 0 instead of failing when no grid is attached.
                if (null != m_Grid)
                {
                    rows = m_Grid.Rows.Count;
                }

                return rows;
            }
        }

        #endregion

        #region Protected Methods

        /// <summary>
        /// create the image cell that shows the state of the row.
        /// </summary>
        /// <returns></returns>
        protected DataGridViewCell GetWarningCell()
        {
            DataGridViewCell oCell = new DataGridViewImageCell();
            // use custom image layout to achive better control diplay.
            ((DataGridViewImageCell)oCell).ImageLayout = DataGridViewImageCellLayout.Normal;

            return oCell;
        }

        /// <summary>
        /// supply the state icon, as the image the image cell paints, for the given state.
        /// </summary>
        /// <param name="state"></param>
        /// <returns></returns>
        protected Object GetWarningValue(eWarningState state)
        {
            Object oValue = null;
            // Any state outside the three enum values returns null, which leaves the cell empty.
            switch (state)
            {
                case eWarningState.None:
                    oValue = m_okImage.ToBitmap();
                    break;
                case eWarningState.Warning:
                    oValue = m_warningImage.ToBitmap();
                    break;
                case eWarningState.Error:
                    oValue = m_errorImage.ToBitmap();
                    break;
            }

            return oValue;
        }

        /// <summary>
        /// Refresh the cell when the data changed.
        /// </summary>
        /// <param name="oJALBERIOGridRow"></param>
        protected void RefreshCell(JALBERIOGridRow oJALBERIOGridRow, int column)
        {
            // The cell object is swapped out first, so the style, read-only flag and value below
            // are set on the new cell; setting them before the swap would lose them.
            DataGridViewCell cell = GetGridCell(oJALBERIOGridRow, column);
            oJALBERIOGridRow.Cells[column] = cell;
            // Mono's cell collection inserts the cell at the index instead of replacing the one there:
            // the old cell then follows it, and the row holds one cell more than the grid has columns.
            if (oJALBERIOGridRow.Cells.Count > m_ColumnCount)
                oJALBERIOGridRow.Cells.RemoveAt(column + 1);
            JALBERIOGridCellStyle style = GetCellStyle(oJALBERIOGridRow, column);
            oJALBERIOGridRow.Cells[column].Style = style;
            // The cell's ReadOnly follows the style, because a style flag alone does not lock the
            // cell.
            oJALBERIOGridRow.Cells[column].ReadOnly = style.ReadOnly;
            object cellValue = GetValue(oJALBERIOGridRow, column);
            oJALBERIOGridRow.Cells[column].Value = cellValue;   
        }

        #endregion

        #region ITableModel Members

        /// <summary>
        /// supply the cell style for the view(JALBERIO.UI.UserControls.TableDataGridView.JALBERIOGrid)
        /// </summary>
        /// <param name="oJALBERIOGridRow"></param>
        /// <param name="column"></param>
        /// <returns></returns>
        public virtual JALBERIOGridCellStyle GetCellStyle(JALBERIOGridRow oJALBERIOGridRow, int column)
        {
            JALBERIOGridCellStyle style = new JALBERIOGridCellStyle();
            // A new Font is built on every call, so each styled cell gets its own instance.
            Font font = new Font("Verdana", 8, FontStyle.Regular);
            style.Font = font;
            style.ReadOnly = true;
            style.ForeColor =  Color.Black;
            style.BackColor = Color.WhiteSmoke;
            // Selection colours copy the normal ones, so selecting a read-only cell does not
            // change how it looks.
            style.SelectionBackColor = style.BackColor;
            style.SelectionForeColor = style.ForeColor;

            return style;
        }


        public int GetColumnCount()
        {
            return m_ColumnCount;
        }

        public Object GetColumnHeader(int column)
        {
            // No bounds check: column must be below the length of the headers array, otherwise
            // IndexOutOfRangeException is thrown.
            return m_ColumnsHeaders[column];
        }

        public int GetColumnWidth(int column)
        {
            // Same bounds rule as the headers, applied to the widths array.
            int width = m_ColumnsWidth[column];
            return width;
        }

        public virtual ContextMenuStrip GetContextMenu(JALBERIOGridRow oJALBERIOGridRow, int column)
        {
            return null;
        }

        public virtual String GetToolTip(JALBERIOGridRow oJALBERIOGridRow, int column)
        {
            return null;
        }

        public virtual void RefreshRow(JALBERIOGridRow oJALBERIOGridRow)
        {
        }
        #endregion
    }
}
