/*
 * Central place that creates database tables, table keys and firmware databases, choosing concrete
 * types from a table type, key, format, device type or application. Table creation chains through
 * its overloads: a hex string yields a DBWrappingStreamTable and any other input yields a DBTable.
 * Database creation by format or device type maps distributed, intermediate and standalone onto
 * FwDistributedDatabase, FwIntermediateDatabase and FwDatabase.
 */
using System;
using JALBERIO.Common.Application.Compiler;
using JALBERIO.Common.Devices;
using JALBERIO.Common.Application;
using JALBERIO.Common.Types;

namespace JALBERIO.FX.Common.Database
{
    public static class DatabaseFactory
    {
        #region Factory Methods

        /// <param name="tableType"></param>
        /// <param name="hexStream"></param>
        public static IDBTable CreateTable(eDBTable tableType, string hexStream)
        {
            // The hex string becomes the table content at once, unlike the DBTable overloads,
            // which start from lengths only.
            DBWrappingStreamTable oDbTable = new DBWrappingStreamTable(new TableKey(tableType));
            oDbTable.SetWrappedHexString(hexStream);
            return oDbTable;
        }

        /// <param name="tableType"></param>
#region CreateTable
        public static IDBTable CreateTable(eDBTable tableType)
        {
            // Delegates with a header length of 0, which ends at DBTable with both lengths 0.
            return CreateTable(tableType, 0);
        }

        /// <param name="tableType"></param>
        /// <param name="headerLength"></param>
        public static IDBTable CreateTable(eDBTable tableType, int headerLength)
        {
            // The one length is passed as both table and header length, so a value of 4 creates
            // DBTable(key, 4, 4).
            return CreateTable(tableType, headerLength, headerLength);
        }
#endregion

        /// <param name="tableType"></param>
#region CreateTable
    public static IDBTable CreateTable(eDBTable tableType, int tableLenght, int headerLength)
        {
      // Every eDBTable overload without a hex string ends here.
      DBTable oDbTable = new DBTable(new TableKey(tableType), tableLenght, headerLength);
            return oDbTable;
        }
#endregion
        /// <param name="tablekey"></param>
#region CreateTable
        public static IDBTable CreateTable(ITableKey tablekey, string hexStream)
        {
            // Same as the eDBTable hex overload, but with a caller-built key.
            DBWrappingStreamTable oDbTable = new DBWrappingStreamTable(tablekey);
            oDbTable.SetWrappedHexString(hexStream);
            return oDbTable;
        }

        /// <param name="tablekey"></param>
        public static IDBTable CreateTable(ITableKey tablekey)
        {
            // Unlike the eDBTable overloads, no lengths are passed here.
            DBTable oDbTable = new DBTable(tablekey);
            return oDbTable;
        }
    #endregion

        /// <param name="tableType"></param>
        /// <param name="subIndex"></param>
    public static ITableKey CreateTableKey(eDBTable tableType, Object subIndex)
    {
      // The sub-index lets several tables share one eDBTable type under distinct keys.
      return new TableKey(tableType, subIndex);
      }

  #region CreateDatabase Methods

        /// <param name="oDevice"></param>
        public static IFwDatabase CreateDatabase(IDevice oDevice)
        {
            IFwDatabase oFwDb = null; ;
            // FX14 maps to distributed, FX15 to standalone and FX06 to intermediate.
            switch (oDevice.DeviceType)
            {
                case eDeviceType.FX14:
                    oFwDb = new FwDistributedDatabase(null);
                    break;
                case eDeviceType.FX15:
                    oFwDb = new FwDatabase();
                    break;
                case eDeviceType.FX06:
                    oFwDb = new FwIntermediateDatabase();
                    break;
            }

            // Any other device type returns null, so callers must check the result.
            return oFwDb;
        }



        /// <param name="cdbFormat"></param>
        public static IFwDatabase CreateDatabase(eCDBApplicationFormat cdbFormat)
        {
            IFwDatabase oFwDb = null; ;
            // No parent application is given to the distributed database here.
            switch (cdbFormat)
            {

                case eCDBApplicationFormat.Distributed:
                    oFwDb = new FwDistributedDatabase(null);
                    break;
                case eCDBApplicationFormat.Intermediate:
                    oFwDb = new FwIntermediateDatabase();
                    break;
                case eCDBApplicationFormat.Standalone:
                    oFwDb = new FwDatabase();
                    break;
            }
            return oFwDb;
        }

        /// <param name="oDeviceType"></param>
        public static IFwDatabase CreateDatabase(eDeviceType oDeviceType)
        {
            // Same mapping as the IDevice overload, keyed on the device type value directly.
            IFwDatabase oFwDb = null; ;
            switch (oDeviceType)
            {
                case eDeviceType.FX14:
                    oFwDb = new FwDistributedDatabase(null);
                    break;
                case eDeviceType.FX15:
                    oFwDb = new FwDatabase();
                    break;
                case eDeviceType.FX06:
                    oFwDb = new FwIntermediateDatabase();
                    break;
            }

            return oFwDb;
        }

        /// <param name="app"></param>
        /// <param name="devApp"></param>
        /// <param name="isMasterControlApplication"></param>
        public static FwDatabase CreateDatabase(IApplication app, IDeviceApplication devApp, bool isMasterControlApplication)
        {
            FwDatabase oDatabase = null;
            // Unlike the other CreateDatabase overloads, an unknown format throws here instead of
            // returning null.
            switch (app.CDBFormat)
            {
                case eCDBApplicationFormat.Distributed:

                    // Device type is tested before the master flag, so an FX15 or FX06 device gets
                    // its own type even when it is the master control application.
                    if (devApp.Device.DeviceType == eDeviceType.FX15)
                    {
                        oDatabase = new FwDatabase(true);
                    }
                    else if (devApp.Device.DeviceType == eDeviceType.FX06)
                    {
                        oDatabase = new FwIntermediateDatabase(true);
                    }
                    else if (isMasterControlApplication)
                    {
                        oDatabase = new FwDatabase(true);
                    }
                    else
                    {
                        // Only a distributed application that is neither FX15, FX06 nor master
                        // control gets a distributed database, and only this one receives the
                        // application.
                        oDatabase = new FwDistributedDatabase(app);
                    }
                    break;

                case eCDBApplicationFormat.Intermediate:
                    // Intermediate and standalone formats pass false where the distributed
                    // branches pass true.
                    oDatabase = new FwIntermediateDatabase(false);
                    break;

                case eCDBApplicationFormat.Standalone:
                    oDatabase = new FwDatabase(false);
                    break;
                default:
                    throw new Exception("Unknown database format.");
            }

            
            return oDatabase;
        }
        #endregion
        #endregion
    }

}
