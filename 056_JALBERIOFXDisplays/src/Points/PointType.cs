/*
 * Describes a point type by an integer id, a name and a firmware code. The id is stored as an int
 * and cast to PointTypeEnum on each read, so values outside the enum are kept as they are. The
 * copy constructor duplicates all three fields. ToString joins id and name with a comma, so id 3
 * and name "Temp" give "3,Temp".
 */
using System;
using JALBERIO.Common.Displays.Points;
using JALBERIO.Common.Displays;

namespace JALBERIO.FX.Displays.Points
{
    [Serializable]
    public class PointType : IPointType, IFirmwareItem
    {
        protected int m_id;
        protected string m_name;
        protected int m_FirmwareCode;

        internal PointType(PointType copy)
        {
            this.m_id = copy.m_id;
            this.m_name = copy.m_name;
            this.m_FirmwareCode = copy.m_FirmwareCode;
        }

        internal PointType(int id, string name, int FirmwareCode)
        {
            m_id = id;
            m_name = name;
            m_FirmwareCode = FirmwareCode;
        }

        #region IPointType Members

        public PointTypeEnum Id
        {
            get
            {
                return (PointTypeEnum)m_id;
            }
        }

        public string Name
        {
            get
            {
                return m_name;
            }
        }

        public int FirmwareCode
        {
            get
            {
                return m_FirmwareCode;
            }
        }

        #endregion

        public override string ToString()
        {
            return m_id + "," + m_name;
        }
    }
}
