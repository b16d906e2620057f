/*
 * Orders LON point rows by building one text key per row and comparing the keys. A key joins a
 * permanence digit, a direction digit (except for column 8), the chosen column's text and a
 * zero-padded LON index, each read from the row's LON network item when it has one and from its
 * application point otherwise. ToggleSort flips the stored order between sorts, and Compare
 * negates the result for Descending; FastMapRowComparer keeps this ordering as is.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Collections;
using JALBERIO.Common.Items;
using JALBERIO.FX.Profiles.LON;


namespace JALBERIO.FX.UI.LON.Control
{
    public abstract class BaseRowComparer : IComparer
    {
        public BaseRowComparer(SortOrder sortOrder, int nColumn, BaseRowComparer oParentRowComparer)
        {
            m_nColumn = nColumn;
            m_eSortOrder = sortOrder;
            m_oParentRowComparer = oParentRowComparer;
        }

        /// <summary>
        /// Key example: a permanent Input row whose cell reads "Temp" with LON index 5 gives
        /// "10Temp005". A non-permanent Output row with the same text and no network index gives
        /// "01Temp999". In ascending order the second row comes first because its key starts with
        /// "0".
        /// </summary>
        public virtual int Compare(object x, object y)
        {
            int nMultiply = 1;
            if (m_eSortOrder == SortOrder.Descending)
                nMultiply = -1;

                              
            // Both arguments must be DataGridViewRowPoint instances; any other object makes the
            // cast throw InvalidCastException.
            DataGridViewRowPoint oRowX=(DataGridViewRowPoint)x;
            DataGridViewRowPoint oRowY=(DataGridViewRowPoint)y;

            string sXPermanent = IsPermanent(oRowX) ? "1" : "0";
            string sYPermanent = IsPermanent(oRowY) ? "1" : "0";
            // For column 8 the prefix is only the permanence digit; every other column also puts
            // Input rows ("0") ahead of all other directions ("1") within each permanence group.
            if (m_nColumn != 8)
            {
                sXPermanent += GetDirection(oRowX) == JALBERIO.Common.Items.eDirection.Input ? "0" : "1";
                sYPermanent += GetDirection(oRowY) == JALBERIO.Common.Items.eDirection.Input ? "0" : "1";
            }

            string sX = GetCellValue(oRowX);
            string sY = GetCellValue(oRowY);

            string sXLonIndex = ConvertLonIndexToString(GetLonIndex(oRowX));
            string sYLonIndex = ConvertLonIndexToString(GetLonIndex(oRowY));
           
            // With the LON index appended last, rows with the same prefix and the same cell text
            // are ordered by LON index. Descending negates the whole result, so the permanence and
            // direction grouping is reversed as well.
            int nRes = String.Compare(sXPermanent + sX + sXLonIndex, sYPermanent + sY + sYLonIndex);
            return (nRes * nMultiply);
        }

        public int ColumnIndex
        {
            get
            {
                return m_nColumn;
            }            
        }

        public SortOrder SortOrdering
        {
            get
            {
                return m_eSortOrder;
            }            
        }

        public void ToggleSort()
        {
            if (m_eSortOrder == SortOrder.Ascending)                
                m_eSortOrder = SortOrder.Descending;
            else
                m_eSortOrder = SortOrder.Ascending;
        }

        /// <summary>
        /// Returns the value of the cell. When the cell is LONIndexType 
        /// returns the string of the LONIndex of the LONNetworkItem ('999' if 
        /// the item is not OnTheNetwork or the LONNetworkItem is null)
        /// When the column is the DataType then returns the string of the
        /// Type column
        /// </summary>
        protected virtual string GetCellValue(DataGridViewRowPoint oRow)
        {
            string sResult = "";


            switch ((eColumnType)m_nColumn)
            {                    
                case eColumnType.LONIndex:
                    sResult=ConvertLonIndexToString(GetLonIndex(oRow));
                    break;
                case eColumnType.Type:
                    sResult=GetDataType(oRow);                    
                    break;
                default:
                    // A null cell value leaves the empty string, so the key rests on the prefix
                    // and LON index alone.
                    if (oRow.Cells[m_nColumn].Value != null)
                        sResult =
                            oRow.Cells[m_nColumn].Value.ToString();
                    break;
            }

            return sResult;
        
        
        }

        /// <summary>
        /// A normalized LONIndex
        /// </summary>
        protected string ConvertLonIndexToString(int nLonIndex)
        {
            // -1 marks a row without a network index and becomes "999". Other values are
            // zero-padded, e.g. 7 gives "007" and 42 gives "042", so indexes up to 999 sort by
            // number even as text.
            if (nLonIndex == -1)
                return "999";
            else
                return nLonIndex.ToString("000");
        }

        /// <summary>
        /// Zero-pads the type's numeric ID to five digits, e.g. 83 gives "00083", so text order
        /// matches number order for IDs below 100000. The LON network item wins over the
        /// application point when present.
        /// </summary>
        protected string GetDataType(DataGridViewRowPoint oRow)
        {
            LONNetworkItem oLONItem =
                (LONNetworkItem)oRow.LONNetworkItem;
            if (oLONItem != null)
                return oLONItem.Type.NumericID.ToString("00000");
            else
                return oRow.AppPoint.Type.NumericID.ToString("00000");
        }

        protected bool IsPermanent(DataGridViewRowPoint oRow)
        {
            LONNetworkItem oLONItem =
                (LONNetworkItem)oRow.LONNetworkItem;
            if (oLONItem != null)
                return oLONItem.IsPermanent;
            else
                return oRow.AppPoint.IsPermanent;
        }

        protected JALBERIO.Common.Items.eDirection GetDirection(DataGridViewRowPoint oRow)
        {
            LONNetworkItem oLONItem =
                (LONNetworkItem)oRow.LONNetworkItem;
            if (oLONItem != null)
                return oLONItem.Direction;
            else
                return oRow.AppPoint.Direction;
        }

        /// <summary>
        /// Returns -1 both when the row has no LON network item and when the item is not on the
        /// network.
        /// </summary>
        protected int GetLonIndex(DataGridViewRowPoint oRow)
        {
            LONNetworkItem oLONItem =
                (LONNetworkItem)oRow.LONNetworkItem;
            if (oLONItem != null)
            {
                if (oLONItem.OnTheNetwork)
                    return oLONItem.LONIndex;
                else
                    return -1;
            }
            return -1;
        }

        protected int m_nColumn = 0;

        protected SortOrder m_eSortOrder = SortOrder.None;

        protected BaseRowComparer m_oParentRowComparer = null;


    }

    class FastMapRowComparer : BaseRowComparer
    {
        public FastMapRowComparer(SortOrder sortOrder, int nColumn)
            :base(sortOrder,nColumn,null)
        {
        }

        public override int Compare(object x, object y)
        {
            return base.Compare(x, y);
        }
    
    
    }


}
