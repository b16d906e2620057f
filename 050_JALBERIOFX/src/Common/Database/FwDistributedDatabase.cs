/*
 * Builds a distributed database image that combines one control database per device application
 * with shared header, common and display areas. The constructor picks a control database type for
 * each device type. Every request for the controller area or the formatted display area
 * regenerates its tables from those control databases, so Size, CalculateXOR, CalculateChecksum
 * and GetExport all see the current contents. SetTable routes incoming tables into areas by table
 * type, and the header and pointer steps derive sizes and offsets from the assembled areas.
 * CalculateHeader reads Size, so the DBSize High field reflects whatever tables are present when
 * it runs.
 */
using System;
using System.Collections.Generic;
using System.Text;

using JALBERIO.Utilities;
using JALBERIO.Utilities.Converters;
using JALBERIO.Utilities.DesignByContract;
using JALBERIO.Common.Devices;
using JALBERIO.Common.Application;
using JALBERIO.Common.Application.Compiler;
using JALBERIO.Common.Types;

namespace JALBERIO.FX.Common.Database
{
   public class FwDistributedDatabase : FwDatabase
   {

      #region private member

      /// <summary>
      /// Fixed distributed header length of 2 bytes × 3 × 4 = 24 bytes. It is used for the pointer
      /// start offset and for both words of the database size.
      /// </summary>
      private const int DISTRIB_HEADER_DIM = sizeof(short) * 3 * 4;

      /// <summary>
      /// Control databases keyed by device application key. Enumeration position decides each one's
      /// role in GetArea: the first becomes the master arranger and each later one an indexed slave
      /// arranger.
      /// </summary>
      private Dictionary<string, FwDatabase> m_ControlDatabases;

      #endregion

      #region contructor

      public FwDistributedDatabase(IApplication app)
      {
         m_ControlDatabases = new Dictionary<string, FwDatabase>();
         // A null application leaves the map empty, so the controller and formatted display areas
         // get no generated tables.
         if (app != null)
         {
            foreach (var devApp in app.DeviceApplications)
            {
               switch (devApp.Device.DeviceType)
               {
                  // Face plate devices get an Intermediate control database created as a slave.
                  // When it is not first in the map, GetArea also packs its extended area, and it
                  // never contributes to the formatted display table.
                  case eDeviceType.DEVICE_FACE_PLATE_MMI:
                     m_ControlDatabases.Add(devApp.Key, new FwIntermediateDatabase(true));
                     break;

                  case eDeviceType.DEVICE_AS_INVARIANT:
                  case eDeviceType.DEVICE_TCCOMMISSIONER:
                     // These device types get a plain FwDatabase created with the same true flag,
                     // so their display area goes into the formatted display table.
                     m_ControlDatabases.Add(devApp.Key, new FwDatabase(true));
                     break;

                  default:
                     // Any other device type aborts construction. A repeated devApp.Key also
                     // throws, from Dictionary.Add.
                     throw new Exception("Unsuppored device type " + devApp.Device.Name);
               }
            }
         }
         m_DBFormat = eCDBApplicationFormat.Distributed;
      }

      #endregion
      #region public methods

      public FwDatabase GetControlDatabase(string deviceKey)
      {
         FwDatabase db = null;

         if (m_ControlDatabases != null)
         {
            // A missing key leaves db null, which Check.Assert reports with the key in its
            // message. A null key makes TryGetValue throw ArgumentNullException.
            m_ControlDatabases.TryGetValue(deviceKey, out db);
         }

         Check.Assert(db != null, "Database identified by key  '" + deviceKey + "' not found in this Database.");

         return db;
      }

      public void SetControlDatabase(string deviceKey, FwDatabase db)
      {
         // An existing key has its database replaced and a new key is added, so the map never
         // holds two entries for one key.
         if (m_ControlDatabases == null)
         {
            m_ControlDatabases = new Dictionary<string, FwDatabase>();
         }
         else if (m_ControlDatabases.ContainsKey(deviceKey))
         {
            m_ControlDatabases[deviceKey] = db;
            return;
         }
         m_ControlDatabases.Add(deviceKey, db);
      }

      #endregion
      #region protected methods

      /// <summary>
      /// The mask keeps bits 16 to 31. They are then shifted into the low 16 bits before the cast to
      /// short, so this returns the high word of the size.
      /// </summary>
      protected virtual short CalculateHighWordOfDBSize()
      {
         // Example: Size 0x12345 minus 24 minus 2 gives 0x1232B; the mask leaves 0x10000 and the
         // shift gives 1. Results from 0x8000 up become negative in the short cast.
         long size = Size - DISTRIB_HEADER_DIM - sizeof(short);
         size &= 0xffff0000;
         size >>= 16;

         return (short)size;
      }

      public override long Size
      {
         get
         {
            // Reading the two areas below makes GetArea rebuild their generated tables first, so
            // the size follows the current control databases.
            long size = base.Size;
            size += GetArea(eDBArea.DISTRIBUTED_CONTROLLER_AREA).GetSize();
            size += GetArea(eDBArea.FORMATTED_DISPLAY_AREA).GetSize();
            return size;
         }
      }

      public override void CalculateChecksum()
      {
         // The checksum input is one entry named AllTables holding the bytes of eight areas
         // concatenated in the order below. The controller and formatted display bytes come from
         // tables that GetArea has just regenerated.
         DBTable crcTable = (DBTable)DatabaseFactory.CreateTable(eDBTable.CHECKSUM_TABLE);

         DBTable.ByteArray byteArray = new DBTable.ByteArray();

         byteArray.AddRange(GetArea(eDBArea.HEADER_AREA).GetBytes());
         byteArray.AddRange(GetArea(eDBArea.DistributedHeader).GetBytes());
         byteArray.AddRange(GetArea(eDBArea.DISTRIBUTED_CONTROLLER_AREA).GetBytes());
         byteArray.AddRange(GetArea(eDBArea.COMMON_VARIABLE_AREA).GetBytes());
         byteArray.AddRange(GetArea(eDBArea.COMMON_FIXED_AREA).GetBytes());
         byteArray.AddRange(GetArea(eDBArea.COMMON_DESCRIPTORS_AREA).GetBytes());
         byteArray.AddRange(GetArea(eDBArea.FORMATTED_DISPLAY_AREA).GetBytes());
         byteArray.AddRange(GetArea(eDBArea.EXPOSED_DISPLAY_AREA).GetBytes());

         crcTable.AddBytes("AllTables", byteArray);
         ushort sum = crcTable.CalculateChecksum();
         // BitConverter yields the ushort in machine byte order. SwapBytes reorders the pair
         // before it is copied into the header's CheckSum field at position 0.
         byte[] bytes = BaseConverter.SwapBytes(BitConverter.GetBytes(sum));
         DBTable headerTable = GetHeaderTable();
         headerTable.CopyRange("CheckSum", 0, bytes);
      }

      public override void AddHeader(string deviceFamilyID, string guuid, string programID, string customerID)
      {
         // The as cast yields null if the stored table is not a DBTable, and CalculateHeader would
         // then throw NullReferenceException at its header.Add calls.
         DBTable headerTable = GetArea(eDBArea.HEADER_AREA).GetTable(eDBTable.HEADER_IDENTIFIER_TABLE) as DBTable;

         CalculateHeader(headerTable, deviceFamilyID, guuid, programID, customerID);
      }

      public override void AddPointers()
      {
         IDBTable pointerTable = GetArea(eDBArea.HEADER_AREA).GetTable(eDBTable.Pointers);

         CalculatePointers(pointerTable as DBPointersTable);
      }

      protected override void CalculatePointers(DBPointersTable pointersTable)
      {
         DBArea area = GetArea(eDBArea.HEADER_AREA) as DBArea;
         // Pointers start after the 24-byte distributed header plus the pointers, customer and NV
         // definition tables. For example, sizes 16, 32 and 40 give InitOffset 24 + 16 + 32 + 40 =
         // 112.
         int offset = DISTRIB_HEADER_DIM + area.GetTable(eDBTable.Pointers).Size + area.GetTable(eDBTable.CUSTOMER_TABLE).Size + area.GetTable(eDBTable.DISTRIBUTED_NV_DEFINITION_TABLE).Size;
         pointersTable.InitOffset = (uint)offset;

         // The four pointed-to tables are passed to AddPointer in this fixed order, after
         // InitOffset has been set.
         pointersTable.AddPointer(area.GetTable(eDBTable.DISTRIBUTED_OBJECTS_TABLE));
         pointersTable.AddPointer(area.GetTable(eDBTable.N2));
         pointersTable.AddPointer(area.GetTable(eDBTable.LON));
         pointersTable.AddPointer(area.GetTable(eDBTable.DISTRIBUTED_CONTROLLER_TABLE));
      }

      protected override void CalculateHeader(DBTable header, string deviceFamilyID, string guuid, string programID, string customerID)
      {
         // Base header fields are written first. The distributed identifier byte, the descriptor
         // count and the high size word are added after them.
         base.CalculateHeader(header, deviceFamilyID, guuid, programID, customerID);
         header.Add("DB Identifier", 0xda);
         DBTable nvDefinitionTable = GetArea(eDBArea.HEADER_AREA).GetTable(eDBTable.DISTRIBUTED_NV_DEFINITION_TABLE) as DBTable;
         // The count is the NV definition table size divided by 10 with integer division: 120
         // bytes give 12. The byte cast keeps only the low 8 bits of counts above 255 in an
         // unchecked build.
         header.Add("Num Descriptors", (byte)(nvDefinitionTable.Size / 10));

         // This reads Size, which rebuilds the generated areas, so the high word depends on the
         // tables loaded at this point.
         header.AddNumber("DBSize High", CalculateHighWordOfDBSize());
      }

      protected override ushort CalculateXOR()
      {
         // Every listed table folds into one running value that starts at 0 and is passed to each
         // CalculateXor in turn. The order is four named header tables, two distributed header
         // tables, then every table of six areas in their Tables order.
         ushort sum = 0;
         DBArea area;

         DBTable table;
         area = (DBArea)GetArea(eDBArea.HEADER_AREA);
         table = (DBTable)area.GetTable(eDBTable.DISTRIBUTED_OBJECTS_TABLE);
         sum = table.CalculateXor(sum);
         table = (DBTable)area.GetTable(eDBTable.N2);
         sum = table.CalculateXor(sum);
         table = (DBTable)area.GetTable(eDBTable.LON);
         sum = table.CalculateXor(sum);
         table = (DBTable)area.GetTable(eDBTable.DISTRIBUTED_CONTROLLER_TABLE);
         sum = table.CalculateXor(sum);

         area = (DBArea)GetArea(eDBArea.DistributedHeader);
         table = (DBTable)area.GetTable(eDBTable.COMMON_VARIABLE_TABLE);
         sum = table.CalculateXor(sum);
         table = (DBTable)area.GetTable(eDBTable.COMMON_DESCRIPTORS_TABLE);
         sum = table.CalculateXor(sum);

         // Fetching this area through GetArea regenerates the arranger tables, so the current
         // master and slave tables are folded in.
         area = (DBArea)GetArea(eDBArea.DISTRIBUTED_CONTROLLER_AREA);
         foreach (DBTable currTable in area.Tables)
         {
            sum = currTable.CalculateXor(sum);
         }

         area = (DBArea)GetArea(eDBArea.COMMON_VARIABLE_AREA);
         foreach (DBTable currTable in area.Tables)
         {
            sum = currTable.CalculateXor(sum);
         }

         area = (DBArea)GetArea(eDBArea.COMMON_FIXED_AREA);
         foreach (DBTable currTable in area.Tables)
         {
            sum = currTable.CalculateXor(sum);
         }

         area = (DBArea)GetArea(eDBArea.COMMON_DESCRIPTORS_AREA);
         foreach (DBTable currTable in area.Tables)
         {
            sum = currTable.CalculateXor(sum);
         }

         area = (DBArea)GetArea(eDBArea.FORMATTED_DISPLAY_AREA);
         foreach (DBTable currTable in area.Tables)
         {
            sum = currTable.CalculateXor(sum);
         }

         area = (DBArea)GetArea(eDBArea.EXPOSED_DISPLAY_AREA);
         foreach (DBTable currTable in area.Tables)
         {
            sum = currTable.CalculateXor(sum);
         }
         return sum;
      }

      protected override DBHeaderTable GetHeaderTable()
      {
         DBArea area = null;
         area = (DBArea)GetArea(eDBArea.HEADER_AREA);
         // The direct cast throws InvalidCastException if the stored header identifier table is
         // not a DBHeaderTable.
         return (DBHeaderTable)area.GetTable(eDBTable.HEADER_IDENTIFIER_TABLE);
      }

      public override string GetExport()
      {
         string strContent;

         // Only the header identifier table of the header area is exported. The other seven areas
         // are exported whole, in the same area order CalculateChecksum uses.
         strContent = GetArea(eDBArea.HEADER_AREA).GetTable(eDBTable.HEADER_IDENTIFIER_TABLE).GetHexValue();
         strContent += GetArea(eDBArea.DistributedHeader).GetHexValue();
         strContent += GetArea(eDBArea.DISTRIBUTED_CONTROLLER_AREA).GetHexValue();
         strContent += GetArea(eDBArea.COMMON_VARIABLE_AREA).GetHexValue();
         strContent += GetArea(eDBArea.COMMON_FIXED_AREA).GetHexValue();
         strContent += GetArea(eDBArea.COMMON_DESCRIPTORS_AREA).GetHexValue();
         strContent += GetArea(eDBArea.FORMATTED_DISPLAY_AREA).GetHexValue();
         strContent += GetArea(eDBArea.EXPOSED_DISPLAY_AREA).GetHexValue();
         return strContent;
      }

      public override IDBArea GetArea(eDBArea areaType)
      {
         IDBArea area = null;

         // The stored area comes from the base. Only the controller and formatted display areas
         // get regenerated tables; other areas and a null result pass through unchanged.
         area = base.GetArea(areaType);
         if (area != null)
         {

            if (area.AreaType == eDBArea.DISTRIBUTED_CONTROLLER_AREA) // this is an extended area for master subordinate communication
            {
               ITableKey key = null;
               DBTable table = null;

               int index = 0; // we should start with zero. The slave index will be == its index in array
               foreach (var slaveDb in m_ControlDatabases.Values)
               {
                  // The first control database enumerated becomes the master arranger, holding
                  // only the bytes of its header area without distribution.
                  if (index == 0) // Master
                  {
                     table = (DBTable)DatabaseFactory.CreateTable(eDBTable.DISTRIBUTED_MC_ARRANGER_TABLE);
                     table.AddBytes("MC", slaveDb.GetArea(eDBArea.HEADER_NO_DISTRIBUTION_AREA).GetBytes());
                     table.ParifyLength();
                  }
                  else // Slave
                  {
                     // Each later database gets an arranger key whose sub-index is its position,
                     // for example 1 for the second, so every slave table has a distinct key.
                     key = DatabaseFactory.CreateTableKey(eDBTable.DISTRIBUTED_SC_ARRANGER_TABLE, index);
                     table = (DBTable)DatabaseFactory.CreateTable(key);
                     table.AddBytes("Slave", slaveDb.GetArea(eDBArea.HEADER_NO_DISTRIBUTION_AREA).GetBytes());
                     // Intermediate slaves also contribute their extended area, appended directly
                     // after their header bytes.
                     if (slaveDb.DBFormat == eCDBApplicationFormat.Intermediate)
                     {
                        table.AddBytes("Slave", slaveDb.GetArea(eDBArea.EXTENDED_AREA).GetBytes());
                     }

                     table.ParifyLength();
                  }
                  // Tables are regenerated and set on every GetArea call for this area rather than
                  // cached.
                  area.SetTable(table);
                  index++;
               }
            }
            else if (area.AreaType == eDBArea.FORMATTED_DISPLAY_AREA)
            {
               // One table collects the display area bytes of every control database that is not
               // Intermediate. It is set into the area after each append, so if every control
               // database is Intermediate the table is never set.
               DBTable table = (DBTable)DatabaseFactory.CreateTable(eDBTable.FORMATTED_DISPLAY_TABLE);
               foreach (var slaveDb in m_ControlDatabases.Values)
               {
                  if (slaveDb.DBFormat != eCDBApplicationFormat.Intermediate)
                  {
                     table.AddBytes("Display", slaveDb.GetArea(eDBArea.DISPLAY_AREA).GetBytes());
                     table.ParifyLength();
                     area.SetTable(table);
                  }
               }
            }
         }
         return area;
      }

      public override string GetDisplayExport()
      {
         // Distributed images have no separate display export; display bytes travel in the
         // formatted display area instead.
         return "";
      }

      public override void SetTable(IDBTable table)
      {
         // Each table goes into the area that matches its type. Types not listed fall through the
         // switch and are ignored without error.
         switch (table.TableType.Type)
         {
            case eDBTable.HEADER_IDENTIFIER_TABLE:
            case eDBTable.Pointers:
            case eDBTable.DISTRIBUTED_NV_DEFINITION_TABLE:
            case eDBTable.LON:
            case eDBTable.CUSTOMER_TABLE:
            case eDBTable.DISTRIBUTED_OBJECTS_TABLE:
            case eDBTable.N2:
            case eDBTable.DISTRIBUTED_CONTROLLER_TABLE:
               (GetArea(eDBArea.HEADER_AREA) as DBArea).SetTable(table as DBTable);
               break;

            case eDBTable.COMMON_VARIABLE_TABLE:
            case eDBTable.COMMON_DESCRIPTORS_TABLE:
               (GetArea(eDBArea.DistributedHeader) as DBArea).SetTable(table as DBTable);
               break;

            case eDBTable.DISTRIBUTED_MC_ARRANGER_TABLE:
            case eDBTable.DISTRIBUTED_SC_ARRANGER_TABLE:
               (GetArea(eDBArea.DISTRIBUTED_CONTROLLER_AREA) as DBArea).SetTable(table as DBTable);
               break;

            case eDBTable.DISPLAY_ARRANGER_TABLE:
            case eDBTable.DISPLAY_COMBOBOX_TABLE:
            case eDBTable.DISPLAY_WIDGET_TABLE:
            case eDBTable.DISPLAY_FIXED_TABLE:
               (GetArea(eDBArea.COMMON_VARIABLE_AREA) as DBArea).SetTable(table as DBTable);
               break;

            case eDBTable.CP_POINTERS_TABLE:
            case eDBTable.LINECP_POINTERS_TABLE:
            case eDBTable.DISPLAY_WIDGET_STRING_TABLE:
            case eDBTable.CP_LOOKUPTABLE_DEF_TABLE:
            case eDBTable.CP_DEFAULT_VALUES_TABLE:
            case eDBTable.CP_LOOKUP_VALUES_TABLE:
            case eDBTable.CP_STRING_LOOKUP_VALUES_TABLE:
            case eDBTable.AREA_DATA_TABLE:
               (GetArea(eDBArea.COMMON_FIXED_AREA) as DBArea).SetTable(table as DBTable);
               break;


            case eDBTable.HVAC_POINTERS_TABLE:
               (GetArea(eDBArea.COMMON_DESCRIPTORS_AREA) as DBArea).SetTable(table as DBTable);
               break;

            case eDBTable.FORMATTED_DISPLAY_TABLE:
               (GetArea(eDBArea.FORMATTED_DISPLAY_AREA) as DBArea).SetTable(table as DBTable);
               break;

            case eDBTable.EXPOSED_DISPLAY_ARRANGER:
               (GetArea(eDBArea.EXPOSED_DISPLAY_AREA) as DBArea).SetTable(table as DBTable);
               break;
         }
      }

      protected override short CalculateLowWordOfDBSize()
      {
         // Example: Size 0x12345 plus 24 minus 2 gives 0x1235B, and the mask keeps 0x235B. The
         // short cast makes values from 0x8000 up negative.
         long size = Size + DISTRIB_HEADER_DIM - sizeof(short);
         size &= 0x0000ffff;
         return (short)size;
      }

      protected override void CreateMainArea()
      {
         // Dictionary.Add throws if an area type is already present, so each creation method can
         // run only once per instance.
         m_Areas.Add(eDBArea.HEADER_AREA, new DBArea(eDBArea.HEADER_AREA, true));
         m_Areas.Add(eDBArea.DistributedHeader, new DBArea(eDBArea.DistributedHeader, true));
         m_Areas.Add(eDBArea.DISTRIBUTED_CONTROLLER_AREA, new DBArea(eDBArea.DISTRIBUTED_CONTROLLER_AREA, true));
      }

      protected override void CreateSpecialArea()
      {
         // These are the five shared and display areas that GetArea, Size, the XOR, the checksum
         // and the export all read.
         m_Areas.Add(eDBArea.COMMON_VARIABLE_AREA, new DBArea(eDBArea.COMMON_VARIABLE_AREA, true));
         m_Areas.Add(eDBArea.COMMON_FIXED_AREA, new DBArea(eDBArea.COMMON_FIXED_AREA, true));
         m_Areas.Add(eDBArea.COMMON_DESCRIPTORS_AREA, new DBArea(eDBArea.COMMON_DESCRIPTORS_AREA, true));
         m_Areas.Add(eDBArea.FORMATTED_DISPLAY_AREA, new DBArea(eDBArea.FORMATTED_DISPLAY_AREA, true));
         m_Areas.Add(eDBArea.EXPOSED_DISPLAY_AREA, new DBArea(eDBArea.EXPOSED_DISPLAY_AREA, true));
      }

      #endregion
   }
}
