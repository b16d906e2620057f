/*
 * Builds the firmware database for one device. AddFwDatabase creates it for the device type
 * derived from the device ID. AddArea and both AddTable overloads then turn hex strings into
 * tables through DatabaseFactory and store them. AddFwDatabase must be called first, because the
 * other adders work on the database it creates.
 */
using JALBERIO.Common.Application;
using JALBERIO.Common.Application.Compiler;
using JALBERIO.Common.Application.Data;
using JALBERIO.Common.Devices;
using JALBERIO.Common.Items;
using JALBERIO.Common.Types;
using JALBERIO.Common.Resources;
using JALBERIO.FX.Common;
using JALBERIO.FX.Common.Database;

namespace JALBERIO.FX.Applications.Data
{
    public class FwDatabaseBuilder : UnknownBuilder, IFwDatabaseBuilder
    {
        #region member variables
        IFwDatabase m_FwDatabase;
        #endregion member variables

        #region constructor
        public FwDatabaseBuilder()
        {
        }

        public FwDatabaseBuilder(ICompositeBuilder oCompositeBuilder) : base(oCompositeBuilder)
        {
        }
        #endregion constructor

        #region IFwDatabaseBuilder Members
        /// <summary>
        /// Each handled area type selects a fixed table kind; for example, Program gives a _PGOBJ
        /// table. The table is set on the configuration area fetched at the start, and area types
        /// not listed add nothing.
        /// </summary>
        public void AddArea(eDBArea areaType, string hexStream)
        {
            IDBArea configArea = m_FwDatabase.GetArea(eDBArea.Configuration);

            IDBTable table;
            switch (areaType)
            {
                case eDBArea.Configuration:
                    table = DatabaseFactory.CreateTable(eDBTable._FXOBJ, hexStream);
                    configArea.SetTable(table);
                    break;

                case eDBArea.FxProfile:
                    table = DatabaseFactory.CreateTable(eDBTable._FXPROP, hexStream);
                    configArea.SetTable(table);
                    break;

                case eDBArea.Enable:
                    table = DatabaseFactory.CreateTable(eDBTable._EXOBJ, hexStream);
                    configArea.SetTable(table);
                    break;

                case eDBArea.Program:
                    table = DatabaseFactory.CreateTable(eDBTable._PGOBJ, hexStream);
                    configArea.SetTable(table);
                    break;
            }
        }

        /// <summary>
        /// The table kind is given directly, and the table is set on the database itself rather
        /// than on an area.
        /// </summary>
        public void AddTable(eDBTable tableType, string hexStream)
        {
            IDBTable table = DatabaseFactory.CreateTable(tableType, hexStream);

            m_FwDatabase.SetTable(table);
        }

        public void AddTable(ITableKey tablekey, string hexStream)
        {
            IDBTable table = DatabaseFactory.CreateTable(tablekey, hexStream);

            m_FwDatabase.SetTable(table);
        }

        public void AddFwDatabase(string strDeviceID, string strFWVersion)
        {
            m_FwDatabase = DatabaseFactory.CreateDatabase(FXPlatform.RetriveDeviceType(strDeviceID));
        }

        public IFwDatabase GetResult()
        {
            return m_FwDatabase;
        }

        /// <summary>
        /// Returns Undefined until AddFwDatabase has created a database.
        /// </summary>
        public eCDBApplicationFormat GetDBFormat()
        {
            eCDBApplicationFormat format = eCDBApplicationFormat.Undefined;
            if (m_FwDatabase != null)
            {
                format = m_FwDatabase.DBFormat;
            }

            return format;
        }

        #endregion IFwDatabaseBuilder Members

    }
}
