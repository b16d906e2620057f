/*
 * Sorts grid rows of DataGridViewRowPoint for the backward-compatibility grid. Compare builds one
 * text key per row and compares the two keys; GetCellValue supplies the part that comes from the
 * sorted column. Permanent rows sort apart from the others, and the LON index breaks ties.
 */
using System;
using System.Windows.Forms;
using JALBERIO.Common.Network.LON;
using JALBERIO.Common.Items;
using JALBERIO.Common.Types;
using JALBERIO.FX.Compilers;
using JALBERIO.FX.Profiles.LON;
using JALBERIO.FX.UI.LON;
using JALBERIO.FX.UI.LON.Control;

namespace JALBERIO.FX.UI.LON.Control {
    internal class BackwardCompatibilityRowComparer : BaseRowComparer {


        #region Class constructor

        public BackwardCompatibilityRowComparer(System.Windows.Forms.SortOrder sortOrder, int nColumn)
            : base(sortOrder, nColumn, null) {
        }

        #endregion

        #region Public methods

        /// <summary>
        /// The key is built from several parts: a permanent flag ("1" or "0"), then a direction
        /// digit (input "0", otherwise "1") except when sorting by LONIndex, then the column value,
        /// then the LON index text. For example, a permanent output row with value "abc" gets the
        /// key "11abc" followed by its index. Descending multiplies the result by -1, so it
        /// reverses the whole order, the permanent grouping included.
        /// </summary>
        public override int Compare(Object x, Object y) {
            int compare = 1;
            if (this.m_eSortOrder == System.Windows.Forms.SortOrder.Descending) {
                compare = -1;
            }
            DataGridViewRowPoint rowA = (DataGridViewRowPoint)x;
            DataGridViewRowPoint rowB = (DataGridViewRowPoint)y;
            string value1 = (IsPermanent(rowA) ? "1" : "0");
            string value2 = (IsPermanent(rowB) ? "1" : "0");
            if (this.m_nColumn != (int)EnumBackwardCompColType.LONIndex) {
                value1 += (GetDirection(rowA) == eDirection.Input ? "0" : "1");
                value2 += (GetDirection(rowB) == eDirection.Input ? "0" : "1");
            }
            value1 += GetCellValue(rowA);
            value2 += GetCellValue(rowB);
            value1 += ConvertLonIndexToString(GetLonIndex(rowA));
            value2 += ConvertLonIndexToString(GetLonIndex(rowB));
            int iResult = String.Compare(value1, value2);
            return iResult * compare;
        }
        #endregion

        #region Protected methods

        /// <summary>
        /// Gets the cell value.
        /// </summary>
        /// <param name="oRow">The o row.</param>
        protected override string GetCellValue(DataGridViewRowPoint oRow) {
            // LONIndex and Type are formatted by helper methods rather than read from the cell.
            // Any other column uses the cell's own value, and a null cell gives an empty string.
            string sValue = String.Empty;
            switch ((EnumBackwardCompColType)m_nColumn) {
                case EnumBackwardCompColType.LONIndex:
                    sValue = ConvertLonIndexToString(GetLonIndex(oRow));
                    break;
                case EnumBackwardCompColType.Type:
                    sValue = GetDataType(oRow);
                    break;
                default:
                    if (oRow.Cells[this.m_nColumn].Value != null) {
                        sValue = oRow.Cells[this.m_nColumn].Value.ToString();
                    }
                    break;
            }
            return sValue;
        }

        #endregion
    }
}
