/*
 * Builds a binary table by appending or inserting named byte sections into one growing byte list.
 * Each section name is also recorded with the bytes last written under it, and Details reports
 * those entries. GetBytes, CalculateChecksum, GetHexValue and the range reads all go through
 * GetByteArray. A header can either overwrite space reserved at construction or be inserted at the
 * front.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Text;

using JALBERIO.Common.Application.Compiler;
using JALBERIO.Utilities.Converters;
using JALBERIO.Common.Utilities;
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Utilities.DesignByContract;

namespace JALBERIO.FX.Common.Database
{
    public class DBTable : IDBTable
    {

        /// <summary>
        /// Sums are reduced modulo 0x10000 so that they fit in a ushort.
        /// </summary>
        protected const int MAX_DIM_CHK = 0x10000;

        /// <summary>
        /// When this is greater than zero, AttachHeader overwrites this many leading bytes instead
        /// of inserting new ones.
        /// </summary>
        int m_headerLength;

        /// <summary>
        /// Counts calls to Add and AddBytes, not bytes. Insert and CopyRange leave it unchanged.
        /// </summary>
        int m_Counter;

        ITableKey m_TableType;
        
        protected ByteArray m_InnerArray;

        /// <summary>
        /// Stores the enumerable that was passed in, not a copy, so later changes to the caller's
        /// list show up in Details.
        /// </summary>
        Dictionary<string, IEnumerable<byte>> m_sections;

        public DBTable(ITableKey tableType)
            : this(tableType,0)
        {
        }

        public DBTable(ITableKey tableType, int headerLength)
            : this(tableType, headerLength, headerLength)
        {
        }

        /// <summary>
        /// ByteArray(int) fills the list with zeros, so the table starts with tableLenght zero
        /// bytes. For example, (key, 4) gives four zero bytes and a header length of 4.
        /// </summary>
        public DBTable(ITableKey tableType, int tableLenght, int headerLength)
        {
            m_InnerArray = new ByteArray(tableLenght);
            m_TableType = tableType;

            m_sections = new Dictionary<string, IEnumerable<byte>>();
            m_headerLength = headerLength;
        }


        public ITableKey TableType
        {
            get
            {
                return m_TableType;
            }
        }

        public virtual int Size
        {
            get
            {
                return m_InnerArray.Count;
            }
        }

        public byte[] GetBytes()
        {
            byte[] res = GetByteArray().ToArray();
            return res;
        }



        public delegate ByteArray HeaderCalculator(DBTable table);

        public string GetHexValue()
        {
            string res = "";

            res = BaseConverter.ByteToHex(GetBytes());

            return res;
        }

        /// <summary>
        /// For example, the bytes 0xFF and 0x02 sum to 0x0101.
        /// </summary>
        public ushort CalculateChecksum()
        {
            int res = 0;
            byte[] array = GetBytes();
            for (int i = 0; i < array.Length; i++)
            {
                res = (res + array[i]) % MAX_DIM_CHK;
            }

            return (ushort)res;
        }

        public int CountElements
        {
            get
            {
                return m_Counter;
            }
        }

        /// <summary>
        /// Each overload converts the value with BitConverter and passes the bytes through
        /// SwapBytes. It then appends them as a single section, so the counter rises by one per
        /// call.
        /// </summary>
        public void AddNumber(string sectionName, UInt16 value)
        {
            AddBytes(sectionName, BaseConverter.SwapBytes(BitConverter.GetBytes(value)));
        }

        public void AddNumber(string sectionName, UInt32 value)
        {
            AddBytes(sectionName, BaseConverter.SwapBytes(BitConverter.GetBytes(value)));
        }

        public void AddNumber(string sectionName, UInt64 value)
        {
            AddBytes(sectionName, BaseConverter.SwapBytes(BitConverter.GetBytes(value)));
        }

        public void AddNumber(string sectionName, Int16 value)
        {
            AddBytes(sectionName, BaseConverter.SwapBytes(BitConverter.GetBytes(value)));
        }

        public void AddNumber(string sectionName, byte value)
        {
            Add(sectionName,value);
        }

        public void AddNumber(string sectionName, Int32 value)
        {
            AddBytes(sectionName, BaseConverter.SwapBytes(BitConverter.GetBytes(value)));
        }

        public void AddNumber(string sectionName, Int64 value)
        {
            AddBytes(sectionName, BaseConverter.SwapBytes(BitConverter.GetBytes(value)));
        }

        public void Add(string byteName, byte b)
        {
            m_InnerArray.Add(b);
            PutSection(byteName, new byte[] { b });

            m_Counter++;
        }

        public void AddBytes(string sectionName, IEnumerable<byte> bytes)
        {
            m_InnerArray.AddRange(bytes);
            PutSection(sectionName, bytes);
            m_Counter++;
        }

        /// <summary>
        /// Later bytes shift right, so offsets computed before the insert no longer point at the
        /// same data.
        /// </summary>
        public void Insert(string sectionName, int index, ByteArray bytes)
        {
            m_InnerArray.InsertRange(index, bytes);
            PutSection(sectionName, bytes);
        }

        public void Insert(string sectionName, int index, byte[] bytes)
        {
            m_InnerArray.InsertRange(index, bytes);
            PutSection(sectionName,bytes);
        }

        /// <summary>
        /// Writes over existing bytes without growing the list. The range from index through index
        /// plus the byte count must lie inside Count, or the List indexer throws.
        /// </summary>
        public void CopyRange(string sectionName, int index, IEnumerable<byte> bytes)
        {
            m_InnerArray.CopyRange(index, bytes);
            PutSection(sectionName, bytes);
        }

        /// <summary>
        /// The calculator sees the table before the header is placed. With a reserved length the
        /// new header must be exactly that long. Without one, it is inserted at index 0 and the
        /// table grows.
        /// </summary>
        public void AttachHeader(HeaderCalculator calculator)
        {
            ByteArray newHeader = calculator(this);
            if (m_headerLength > 0)
            {
                Check.Assert(m_headerLength == newHeader.Count, "Invalid Header length:");
                m_InnerArray.CopyRange(0, newHeader);
                PutSection("Header", newHeader);
            }
            else
            {
                Insert("Header", 0, newHeader);
            }
        }

        /// <summary>
        /// A second write under the same name replaces the first one, so Details shows only the
        /// latest bytes.
        /// </summary>
        private void PutSection(string p, IEnumerable<byte> ba)
        {
            if (m_sections.ContainsKey(p))
            {
                m_sections[p] = ba;
            }
            else
            {
                m_sections.Add(p, ba);
            }
        }

        /// <summary>
        /// Returns the live list, not a copy. Overriding it changes what GetBytes, the checksum and
        /// the range reads see.
        /// </summary>
        public virtual ByteArray GetByteArray() 
        {
            return m_InnerArray;
        }

        public byte[] GetBytes(int startIndex)
        {
            return GetBytes(startIndex, Size - startIndex);
        }

        /// <summary>
        /// Copies out of a full snapshot, and Array.Copy throws when startIndex plus length exceeds
        /// Size.
        /// </summary>
        public byte[] GetBytes(int startIndex, int length)
        {
            byte[] res = new byte[length];

            Array.Copy(GetBytes(), startIndex, res, 0, length);

            return res;
        }

        public void ParifyLength()
        {
            GetByteArray().ParifyLength();
        }

        public IEnumerable<string> Details
        {
            get
            {
                List<string> details = new List<string>();
                foreach (string key in m_sections.Keys)
                {
                    // One "name|hex" entry for each section name, in the dictionary's enumeration
                    // order.
                    details.Add( key + "|" +BaseConverter.ByteToHex(m_sections[key]));
                }
                return new ReadOnlyList<string>(details);
            }
        }


        /// <summary>
        /// Calculate the Xor of this section
        /// </summary>
        /// <param name="value">initial Xor Value</param>
        /// <returns>Result of all Xor of this section</returns>
        public ushort CalculateXor(ushort value)
        {
            // Reads m_InnerArray directly, not GetByteArray. Bytes affect only the low eight bits,
            // so for example an initial value of 0x1200 with the bytes 0x0F and 0x01 gives 0x120E.
            ushort res = value;
            if (m_InnerArray != null)
            {
                for (int i = 0; i < Size; i++)
                {
                    res = (ushort)(res ^ (m_InnerArray[i]));
                }
            }
            return res;
        }

        /// <summary>
        /// Stays at -1 until it is assigned through SpecialTableId.
        /// </summary>
        int m_tableId = -1;
        public int SpecialTableId
        {
            get
            {
                return m_tableId;
            }
            set
            {
                m_tableId = value;
            }
        }

        public override string ToString()
        {
            return EnumStringConverter.EnumToString(m_TableType.Type) + " (" + Size + ") => " + GetHexValue();
        }

        #region ByteArray
        public class ByteArray : List<byte>
        {

            public ByteArray()
                : this(0)
            {
            }

            /// <summary>
            /// Unlike a List capacity, the argument here becomes the Count: each slot is filled
            /// with a zero byte.
            /// </summary>
            public ByteArray(int capacity)
                : base(capacity)
            {
                for (int i = 0; i < capacity; i++)
                {
                    Add(0);
                }
                
            }

            
            public ByteArray(ByteArray bytes)
                : base(bytes)
            {
            }

            public ByteArray(byte[] bytes)
                : base(bytes)
            {
            }

            /// <summary>
            /// Adds one zero byte when Count is odd, so a length of 5 becomes 6.
            /// </summary>
            public void  ParifyLength() 
            {
                if (Count % 2 == 1)
                {
                    Add(0);
                }
            }

            public override string ToString()
            {

                return "( size: " + Count + ")=> " + BaseConverter.ByteToHex(ToArray());
            }

            /// <summary>
            /// Moves index forward one step per byte and never appends.
            /// </summary>
            public void CopyRange(int index, IEnumerable<byte> bytes)
            {
                foreach (var b in bytes)
                {
                    this[index++] = b;
                }
            }

        }
        #endregion


    }
}
