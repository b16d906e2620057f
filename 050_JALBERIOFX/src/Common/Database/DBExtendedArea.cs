/*
 * Combines an area's own content with child areas stored one per area type, so that its size,
 * bytes and checksum cover the parent followed by each child. Children are added one by one
 * through AddArea, or all three at once by CreateInnerTablesAndAreas when the area type is
 * ePortData. GetArea looks a child up by its type. Passing true to the excluding overloads of
 * GetSize and CalculateChecksum restricts the result to the parent alone.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

using JALBERIO.Common.Application.Compiler;
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Utilities.Converters;
using JALBERIO.Common.Utilities;
using JALBERIO.Utilities.DesignByContract;

namespace JALBERIO.FX.Common.Database
{
    public class DBExtendedArea : DBArea
    {

        /// <summary>
        /// Keyed by each child's AreaType, so a parent holds at most one child of any type.
        /// </summary>
        Dictionary<eDBArea, DBArea> m_Areas;


        int m_AreaId;

        /// <summary>
        /// Forwards with createInnerStructure set to false.
        /// </summary>
        public DBExtendedArea(int areaId, eDBArea areaType)
            : this(areaId, areaType, false)
        {
        }

        public DBExtendedArea(int areaId, eDBArea areaType, bool createInnerStructure)
            : base(areaType, createInnerStructure)
        {
            m_AreaId = areaId;
            m_Areas = new Dictionary<eDBArea, DBArea>();
        }

        public int AreaId
        {
            get
            {
                return m_AreaId;
            }
        }

        /// <summary>
        /// The list is built from the dictionary's Values on every read.
        /// </summary>
        public JALBERIO.Utilities.Collections.Generics.IReadOnlyList<DBArea> SubAreas
        {
            get { return new ReadOnlyList<DBArea>(m_Areas.Values); }
        }

        /// <summary>
        /// Dictionary.Add throws ArgumentException when a child with the same AreaType is already
        /// present.
        /// </summary>
        public void AddArea(DBArea area)
        {
            m_Areas.Add(area.AreaType, area);
        }

        public override void SetTable(IDBTable table)
        {
            base.SetTable(table);
        }

        public override IDBArea GetArea(eDBArea areaType)
        {
            // res stays null when m_Areas is unset or the type is absent. Check.Assert then
            // receives that condition together with the missing type's name.
            DBArea res = null;
            if (m_Areas != null)
            {
                m_Areas.TryGetValue(areaType, out res);
            }

            Check.Assert(res != null, "Sub Area '" + EnumStringConverter.EnumToString(areaType) + "' not found in this Area.");
            return res;
        }

        public override int GetSize()
        {
            return GetSize(false);
        }

        /// <summary>
        /// Each child's GetSize is virtual, so an extended child also adds the sizes of its own
        /// children.
        /// </summary>
        public int GetSize(bool excludeSubAreas)
        {
            int size = base.GetSize();
            if (excludeSubAreas == false)
            {
                foreach (DBArea subArea in m_Areas.Values)
                {
                    size += subArea.GetSize();
                }
            }
            return size;
        }


        /// <summary>
        /// Writes the parent's bytes first, then each child's bytes in the dictionary's enumeration
        /// order.
        /// </summary>
        public override byte[] GetBytes()
        {
            DBTable.ByteArray res = new DBTable.ByteArray();

            res.AddRange(base.GetBytes());

            foreach (DBArea subArea in m_Areas.Values)
            {
                res.AddRange(subArea.GetBytes());
            }

            return res.ToArray();
        }

        public override ushort CalculateChecksum()
        {
            return CalculateChecksum(false);
        }

        /// <summary>
        /// Uses the same modulo-0x10000 sum as the byte checksum. For example, a parent sum of
        /// 0xFFF0 plus a child sum of 0x0020 gives 0x10010 % 0x10000 = 0x0010.
        /// </summary>
        public ushort CalculateChecksum(bool excludeSubAreas)
        {
            int res = base.CalculateChecksum();
            if (excludeSubAreas == false)
            {
                foreach (DBArea subArea in m_Areas.Values)
                {
                    res = (res + subArea.CalculateChecksum()) % MAX_DIM_CHK;
                }
            }
            return (ushort)res;
        }

        protected override void CreateInnerTablesAndAreas()
        {
            base.CreateInnerTablesAndAreas();

            switch (AreaType)
            {
                case eDBArea.ePortData:
                    // A fresh dictionary is assigned here, which drops any children added earlier.
                    m_Areas = new Dictionary<eDBArea, DBArea>();
                    m_Areas.Add(eDBArea.eRcvdDataDes, new DBArea(eDBArea.eRcvdDataDes, true));
                    m_Areas.Add(eDBArea.eTxDataDes, new DBArea(eDBArea.eTxDataDes, true));
                    m_Areas.Add(eDBArea.eSendRequestList, new DBArea(eDBArea.eSendRequestList, true));
                    break;
                // ePortData is the only area type accepted here; any other type throws.
                default:
                    throw new Exception("Unknown Area");
            }

        }
    }
}
