/*
 * Keeps a firmware database as a map of typed areas. The main area holds the header, pointer and
 * data tables, and the display area holds display data. The header is built in a fixed field order
 * with a zero checksum placeholder. Pointers start right after the 20-byte header and 14-byte
 * pointer table. CalculateChecksum then overwrites that placeholder, so AddHeader must run before
 * it. CalculateCRC folds an XOR over the five main data tables into the header's application ID.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Globalization;

using JALBERIO.Common.Application.Compiler;
using JALBERIO.Utilities.Converters;
using JALBERIO.Common.Utilities;


namespace JALBERIO.FX.Common.Database
{
    public class FwDatabase : IFwDatabase
    {
        /// <summary>
        /// Modulus for CalculateCheckSum, keeping the running sum within 16 bits.
        /// </summary>
        protected const int MAX_DIM_CHK = 65536;
        /// <summary>
        /// 20 bytes = checksum 2 + size 2 + class ID 2 + customer ID 2 + application ID 4 + program
        /// ID 8.
        /// </summary>
        internal const int STND_HEADER_DIM = 20;
        internal const int CDB_SIZE_DIM = 2;
        internal const int CHECKSUM_DIM = 2;
        private const int CDB_CLASS_ID_DIM = 2;
        private const int CDB_CUST_ID_DIM = 2;
        private const int CDB_APP_ID_DIM = 4;
        private const int CDB_PROGRAM_ID_DIM = 8;
        /// <summary>
        /// 14 bytes = 7 standalone pointers x POINTER_DIM 2. Together with the header this gives
        /// the offset 34 used in CalculatePointers.
        /// </summary>
        internal const int POINTERS_DIM = 14;
        internal const int POINTER_DIM = 2;

        protected Dictionary<eDBArea, DBArea> m_Areas;
        protected bool m_IsSlave;
        protected JALBERIO.Common.Types.eCDBApplicationFormat m_DBFormat;
        public FwDatabase() : this(false) { }
        
        public FwDatabase(bool isSlave) 
        {
            m_Areas = new Dictionary<eDBArea, DBArea>();
            m_IsSlave = isSlave;
            CreateMainArea();
            CreateSpecialArea();
            m_DBFormat = JALBERIO.Common.Types.eCDBApplicationFormat.Standalone;
        }

        public virtual string GetExport() 
        {
            return GetArea(eDBArea.MainDB).GetHexValue();
        }

        public virtual string GetDisplayExport() 
        {
            return GetArea(eDBArea.DisplayDB).GetHexValue();
        }

        #region Properties

        public JALBERIO.Common.Types.eCDBApplicationFormat DBFormat
        {
            get
            {
                return m_DBFormat;
            }
        }

        /// <summary>
        /// Gets a container of data for the givean area type
        /// </summary>
        /// <param name="areaType">Type of area</param>
        /// <returns>The given area if exists</returns>
        public virtual IDBArea GetArea(eDBArea areaType)
        {
            DBArea area = null;
            if (m_Areas != null)
            {
                m_Areas.TryGetValue(areaType, out area);
            }
            // A missing area fails the contract check. The message names the area type.
            Utilities.DesignByContract.Check.Assert(area != null, "Area '" + EnumStringConverter.EnumToString<eDBArea>(areaType) + "' not found in this Database.");
            return area;

        }

        public void SetArea(IDBArea area) 
        {
            // Re-setting an area type replaces the earlier area, so there is at most one area per
            // type.
            if (m_Areas.ContainsKey(area.AreaType))
            {
                m_Areas[area.AreaType] = area as DBArea;
            }
            else
            {
                m_Areas.Add(area.AreaType, area as DBArea);
            }
        }

        public virtual void SetTable(IDBTable table) 
        {
            DBArea area = null;
            area = GetArea(eDBArea.MainDB) as DBArea;
            // Main-database table types go to the main area and display tables to the display
            // area. Any other type is ignored here.
            switch (table.TableType.Type)
            {
                case eDBTable.Header:
                case eDBTable.Pointers:
                case eDBTable.Objects:
                case eDBTable.NV:
                case eDBTable.CP:
                case eDBTable.N2:
                case eDBTable.LON:
                case eDBTable.CPValues:
                    area.SetTable(table as DBTable);
                    break;
                case eDBTable.DisplaySchneider:
                    DBArea dispArea = GetArea(eDBArea.DisplayDB) as DBArea;
                    dispArea.SetTable(table as DBTable);
                    break;
            }
        }

        /// <summary>
        /// Get the size of the FcDb, in bytes
        /// </summary>
        public virtual long Size 
        {
            get 
            {
                long size = 0;
                // Adds up every stored area, including the display area.
                foreach (DBArea area in m_Areas.Values) 
                {
                    size += area.GetSize();
                }
                return size;
            }
        }

        public IEnumerable<DBArea> Areas
        {
            get { return m_Areas.Values; }
        }


        #endregion

        #region Public methods

        public virtual string GetGUUID() 
        {
            DBArea area = null;
            area = GetArea(eDBArea.MainDB) as DBArea;
            DBHeaderTable table = area.GetTable(eDBTable.Header) as DBHeaderTable;
            return table.GetGUUID();
        }

        public virtual void AddHeader(string deviceFamilyID, string guuid, string programID, string customerID) 
        {
            DBArea area = null;
            area = GetArea(eDBArea.MainDB) as DBArea;
            DBTable headerTable = area.GetTable(eDBTable.Header) as DBTable;
            CalculateHeader(headerTable, deviceFamilyID, guuid, programID, customerID);
        }

        public virtual void AddPointers() 
        {
            DBArea area = null;
            area = GetArea(eDBArea.MainDB) as DBArea;
            DBPointersTable ptrTable = area.GetTable(eDBTable.Pointers) as DBPointersTable;
            CalculatePointers(ptrTable);
        }

        public virtual void CalculateCRC(ushort profileCheck) 
        {
            ushort fullXOR = CalculateXOR();
            ushort ptrChecksum = 0;
            if (!m_IsSlave)
            {
                // Taken modulo 65535. For example, fullXOR 0xFFF0 + profileCheck 0x0020 = 65552,
                // which gives 17. A slave leaves out the profile check.
                ptrChecksum = (ushort)((fullXOR + profileCheck) % ushort.MaxValue);
            }
            else
            {
                ptrChecksum = (ushort)(fullXOR % ushort.MaxValue);
            }
            DBHeaderTable headerTable = GetHeaderTable();
            
            headerTable.UpdateApplicationID(ptrChecksum);
        }

        protected virtual DBHeaderTable GetHeaderTable() 
        {
            DBArea area = null;
            area = GetArea(eDBArea.MainDB) as DBArea;
            return area.GetTable(eDBTable.Header) as DBHeaderTable;
        }

        public virtual void CalculateChecksum() 
        {
            DBArea area = null;
            area = GetArea(eDBArea.MainDB) as DBArea;
            DBTable headerTable = area.GetTable(eDBTable.Header) as DBTable;
            // Uses the area's own checksum routine. The value is written with its BitConverter
            // byte order reversed into the "CheckSum" field that CalculateHeader added.
            ushort checksum = area.CalculateChecksum();
            byte[] swapedValue = BaseConverter.SwapBytes(BitConverter.GetBytes(checksum));
            headerTable.CopyRange("CheckSum", 0, swapedValue);
        }

        public virtual string GetHexValue(eDBArea areaType,eDBTable tableType)
        {
            DBArea area = (DBArea)GetArea(areaType);
            string hex = string.Empty;
            // Returns an empty string when the area has no such table.
            if (area.ContainsTable(tableType))
                hex = pGetHexValue(tableType, area);

            return hex;
        }

        #endregion

        #region Private methods

        protected virtual short CalculateLowWordOfDBSize() 
        {
            short sumOfDBPieces = 0;
            DBArea area = GetArea(eDBArea.MainDB) as DBArea;
            // Leaves out CPValues and the pointer table. The short casts keep only the low 16 bits
            // of the sum in the default unchecked context.
            sumOfDBPieces = (short)(area.GetTable(eDBTable.Objects).Size +
                area.GetTable(eDBTable.NV).Size +
                area.GetTable(eDBTable.CP).Size +
                area.GetTable(eDBTable.N2).Size +
                area.GetTable(eDBTable.LON).Size);
            // Example: data sizes 10+6+4+0+0=20 give 20+14+20-2 = 52. The size field's own 2 bytes
            // are subtracted.
            return (short)(STND_HEADER_DIM + POINTERS_DIM + sumOfDBPieces - CDB_SIZE_DIM);

        }

        protected virtual void CreateMainArea() 
        {
            m_Areas.Add(eDBArea.MainDB, new DBArea(eDBArea.MainDB,true));  
        }

        protected virtual void CreateSpecialArea()
        {
            m_Areas.Add(eDBArea.DisplayDB, new DBArea(eDBArea.DisplayDB,true));
        }

        protected virtual void CalculatePointers(DBPointersTable pointersTable) 
        {
            DBArea area = null;
            area = GetArea(eDBArea.MainDB) as DBArea;

            //GENERIC Pointer calc

            pointersTable.InitOffset = 34;
            pointersTable.AddPointer(area.GetTable(eDBTable.Objects));
            pointersTable.AddPointer(area.GetTable(eDBTable.NV));
            pointersTable.AddPointer(area.GetTable(eDBTable.CP));
            pointersTable.AddPointer(area.GetTable(eDBTable.N2));
            pointersTable.AddPointer(area.GetTable(eDBTable.LON));
            pointersTable.AddPointer(area.GetTable(eDBTable.CPValues));
        }

        protected virtual void CalculateHeader(DBTable header, string deviceFamilyID, string guuid, string programID, string customerID)
        {
            // HexNumber parsing means a value like "01A3" becomes 0x01A3. More than 4 hex digits
            // overflows short and throws.
            short deviceID = short.Parse(deviceFamilyID, NumberStyles.HexNumber);
            short dbSize = CalculateLowWordOfDBSize();
            short customerIDShort = short.Parse(customerID, NumberStyles.HexNumber);
            int _guuid = int.Parse(guuid, NumberStyles.HexNumber);

            byte[] checkSum = new byte[CHECKSUM_DIM];
            byte[] _dbSize = new byte[CDB_SIZE_DIM];
            byte[] _deviceID = new byte[CDB_CLASS_ID_DIM];
            byte[] _customerID = new byte[CDB_CUST_ID_DIM];
            byte[] applicationID = new byte[CDB_APP_ID_DIM];
            byte[] _programID = new byte[CDB_PROGRAM_ID_DIM];

            _dbSize = BaseConverter.SwapBytes(BitConverter.GetBytes(dbSize));
            _deviceID = BaseConverter.SwapBytes(BitConverter.GetBytes(deviceID));
            _customerID = BaseConverter.SwapBytes(BitConverter.GetBytes(customerIDShort));
            applicationID = BaseConverter.SwapBytes(BitConverter.GetBytes(_guuid));
            // Its length comes from the hex string, not from CDB_PROGRAM_ID_DIM.
            _programID = BaseConverter.HexToByte(programID);


            // The order of these calls fixes the header layout. The all-zero checksum is a
            // placeholder filled in later by CalculateChecksum.
            header.AddBytes("CheckSum", checkSum);
            header.AddBytes("DBSize", _dbSize);
            header.AddBytes("DeviceID", _deviceID);
            header.AddBytes("CustomerID", _customerID);
            header.AddBytes("ApplicationID", applicationID);
            header.AddBytes("ProgramID", _programID);


        }

        protected virtual UInt16 CalculateXOR() 
        {
            ushort xorVal;
            DBArea area = GetArea(eDBArea.MainDB) as DBArea;
            DBTable oTable = (DBTable)area.GetTable(eDBTable.Objects);
            // Each table's XOR is seeded with the previous result, starting from 0. CPValues is
            // not part of it.
            xorVal = oTable.CalculateXor(0);
            oTable = (DBTable)area.GetTable(eDBTable.NV);
            xorVal = oTable.CalculateXor(xorVal);
            oTable = (DBTable)area.GetTable(eDBTable.CP);
            xorVal = oTable.CalculateXor(xorVal);
            oTable = (DBTable)area.GetTable(eDBTable.N2);
            xorVal = oTable.CalculateXor(xorVal);
            oTable = (DBTable)area.GetTable(eDBTable.LON);
            xorVal = oTable.CalculateXor(xorVal);
            return xorVal ;
        }

        protected static string pGetHexValue(eDBTable tableType, DBArea containerArea)
        {
            string table = "";
            // Droppable asks for the hex of the whole area instead of a single table.
            if (tableType != eDBTable.Droppable)
                table = containerArea.GetTable(tableType).GetHexValue();
            else
                table = containerArea.GetHexValue();

            return table;
        }

        public static int CalculateCheckSum(byte[] buffer, int startVal)
        {
            int checkSum = startVal;
            for (int i = 0; i < buffer.Length; i++)
            {
                // Example: bytes {0xFF, 0x02} with startVal 0 give 257. The sum wraps at 65536.
                checkSum = (checkSum + buffer[i]) % MAX_DIM_CHK;
            }
            return checkSum;
        }

        #endregion
    }
}
