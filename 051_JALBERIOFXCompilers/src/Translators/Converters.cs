/*
 * Base classes for the translators. Each one stores the firmware database it was created with, so
 * subclasses can read its format, and turns a source object into a database area or a table.
 * AreaTranslator also provides a helper that builds table descriptor entries for an extended area.
 */
using System;
using JALBERIO.FX.Common.Database;
using JALBERIO.Utilities.Converters;

namespace JALBERIO.FX.Compilers.Translators
{    
    public abstract class AreaTranslator
    {
        protected readonly FwDatabase m_Database;

        public AreaTranslator(FwDatabase db)
        {
            m_Database = db;
        }

        public abstract DBArea Translate(object source);

        /// <summary>
        /// Appends one 4-byte entry for each table in the area: the table id, a zero byte, then the
        /// starting offset as byte-swapped 16-bit BitConverter output. Tables whose id is 0xFF are
        /// skipped and do not advance the offset. For example, with a start offset of 10 and table
        /// sizes 6 and 4, the entries get offsets 10 and 16.
        /// </summary>
        protected void pCompileDescriptorsTable(DBTable oDescriptorsTable, DBExtendedArea oArea, int NumberOfAreas, int iOffset)
        {
            foreach (DBTable oTable in oArea.Tables)
            {
                byte bIDTable = (byte)oTable.SpecialTableId;

                if (bIDTable != 0xFF)
                {
                    DBTable.ByteArray baTemp = new DBTable.ByteArray();
                    baTemp.Add(bIDTable);
                    baTemp.Add(0x00);
                    // The offset must fit in 16 bits, otherwise Convert.ToUInt16 throws
                    // OverflowException.
                    baTemp.AddRange(BaseConverter.SwapBytes(BitConverter.GetBytes(Convert.ToUInt16(iOffset))));

                    oDescriptorsTable.AddBytes("Table", baTemp);
                    iOffset += oTable.Size;
                }
            }
        }
    }
    /// <summary>
    /// Base class for translators whose output is a single DBTable rather than an area.
    /// </summary>
    public abstract class TableTranslator
    {
        protected readonly FwDatabase m_Database;

        public TableTranslator(FwDatabase db)
        {
            m_Database = db;
        }

        abstract public DBTable Translate(Object source);
    }
}
