/*
 * Builds a distributed controller image by compiling each device application into its own control
 * database with a slave translator and storing it under its device key in an
 * FwDistributedDatabase. It then adds the shared cross-reference, array, device-address, protocol,
 * resources, events and trends tables, and writes one 10-byte descriptor per area.
 * TranslateDescriptors places the data right after the descriptor block, and that block is sized
 * by the area count pCalculateNumAreas makes in the constructor, so both must agree on which areas
 * exist. TranslateAll fixes the order of all steps.
 */
using System;
using System.Collections.Generic;
using JALBERIO.FX.Common;
using System.Linq;
using JALBERIO.FX.Common.Database;
using JALBERIO.FX.Compilers.Translators;
using JALBERIO.Utilities.Converters;
using JALBERIO.Common.Application.Compiler;
using JALBERIO.Common.Application;
using JALBERIO.Common.Services;
using JALBERIO.Common.Types;

namespace JALBERIO.FX.Compilers
{
    public class DistributedTranslator : Translator
    {
        #region Definitions
        // CDB Format Distributed
        // FIXDIMENSIONSCDB
        public const int DIM_CDB_CHECKSUM = 2;
        public const int DIM_CDB_SIZE_LOW = 2;
        public const int DIM_CDB_DEVICE_ID = 4;
        public const int DIM_CDB_APP_ID = 4;
        public const int DIM_CDB_PROGRAM_ID = 8;
        public const int DIM_CDB_DBAPP_ID = 1;
        public const int DIM_CDB_NUM_FILE_DESC = 1;
        public const int DIM_CDB_SIZE_HIGH = 2;
        public const int DIM_CDB_CLASS_ID = 2;
        public const int DIM_CDB_CUST_ID = 2;
        /// <summary>
        /// Fixed header length; it is the first term of the start offset that TranslateDescriptors
        /// computes for area data.
        /// </summary>
        public const int DIM_CDB_HEADER = 24;

        public const int DIM_CDB_PTR_TRANS_TABLE = 4;
        public const int DIM_CDB_PTR_N2OPEN_TABLE = 4;
        public const int DIM_CDB_PTR_LON_TABLE = 4;
        public const int DIM_CDB_PTR_ARRAY_TABLE = 4;

        public const int DIM_N2_REGION_NUM_ITEMS = 1;
        public const int DIM_N2_REGION_ITEM_SIZE = 4;

        public const int DIM_LON_TABLE_SIZE = 2;

        /// <summary>
        /// The four 4-byte table pointers give 16 bytes, and these also come before the area data.
        /// </summary>
        public const int DIM_CDB_HEADER_PTR_TABLES = DIM_CDB_PTR_TRANS_TABLE + DIM_CDB_PTR_N2OPEN_TABLE + DIM_CDB_PTR_LON_TABLE + DIM_CDB_PTR_ARRAY_TABLE;
        public const int DIM_CDB_ADDRESS_TABLE = 32;

        public const int DIM_CDB_AREA_TYPE_ID = 1;
        public const int DIM_CDB_LOGICAL_DEVICE_ADDRESS = 1;
        public const int DIM_CDB_AREA_PTR = 4;
        public const int DIM_CDB_AREA_SIZE = 4;
        /// <summary>
        /// One area descriptor is 1-byte area ID + 1-byte logical device address + 4-byte pointer +
        /// 4-byte size = 10 bytes. TranslateDescriptors reserves this many bytes per area counted
        /// in m_numAreas.
        /// </summary>
        public const int DIM_CDB_HEADER_AREA_DESC = 10;

        /// <summary>
        /// Area ID bytes, written as the first field of a descriptor by pTranslateSingleDescriptor.
        /// </summary>
        public const byte APP_AREA_TYPE_ID = 0x20;
        public const byte INT_DISPLAY_AREA_TYPE_ID = 0x21;
        public const byte REM_DISPLAY_AREA_TYPE_ID = 0x22;
        public const byte EXT_N2_TABLE = 0x23;
        public const byte BACNET_TABLE_ID = 0x3c;
        public const byte EVENT_AREA_TYPE_ID = 0x30;
        public const byte WEB_EVENT_AREA_TYPE_ID = 0x31;
        public const byte WEB_AREA_TYPE_ID = 0x32;
        public const byte TRENDLOG_AREA_TYPE_ID = 0x33;
        public const byte RESOURCES_AREA_TYPE_ID = 0x34;
        public const byte COMMISSIONING_AREA_TYPE_ID = 0x35;
        public const byte SMS_EVENT_AREA_TYPE_ID = 0x36;
        public const byte FAX_EVENT_AREA_TYPE_ID = 0x37;
        public const byte EMAIL_EVENT_AREA_TYPE_ID = 0x38;
        public const byte PRINTER_EVENT_AREA_TYPE_ID = 0x39;
        public const byte STRING_EVENT_AREA_TYPE_ID = 0x3A;
        public const byte RES_REFS_AREA_TYPE_ID = 0x3B;

        #endregion

        /// <summary>
        /// Shared by TranslateEventsArea, which takes notification tables from it, and by
        /// pAddStrings, which takes the events string table.
        /// </summary>
        private ServicesAreaTranslator m_ServicesTranslator;

        private DBTable m_Descriptors;

        private int m_offset;
        /// <summary>
        /// Count of area descriptors the header holds. It is set once by pCalculateNumAreas during
        /// construction and multiplied by DIM_CDB_HEADER_AREA_DESC in TranslateDescriptors.
        /// </summary>
        private int m_numAreas;

        /// <summary>
        /// Both constructors build the services translator on m_fwDb and count the areas at once,
        /// because TranslateDescriptors needs that count to know where area data starts.
        /// </summary>
        public DistributedTranslator(IApplication app, IDeviceApplication devApp) : base(app, devApp, false) { m_ServicesTranslator = new ServicesAreaTranslator(m_fwDb); pCalculateNumAreas(); }

        /// <summary>
        /// Same as the constructor above, but passes a forced CDB format to the base translator.
        /// </summary>
        public DistributedTranslator(IApplication app, IDeviceApplication devApp, eCDBApplicationFormat forcedFormat) : base(app, devApp, false, forcedFormat) { m_ServicesTranslator = new ServicesAreaTranslator(m_fwDb); pCalculateNumAreas(); }

        /// <summary>
        /// The per-device databases come first because UpdateSlavesHeaders and TranslateDescriptors
        /// read them. TranslateDescriptors follows every area and table translation because it
        /// reads their final sizes. ComputeHeader runs last over the finished image.
        /// </summary>
        public override void TranslateAll()
        {
            TranslateApplicationTables();
            UpdateSlavesHeaders();

            TranslateCrossReferenceTable();
            TranslateArrayStruct();
            TranslateDeviceAddress();
            // These are whole-value comparisons, not bit tests. N2 is built for any profile other
            // than exactly BACnet, LON only for exactly LON, and BACnet only for exactly BACnet.
            if (m_application.NetworkProfile.UsedProtocolsFlag != JALBERIO.Common.Network.eProtocolProfiles.BACnet)
            {
                TranslateN2();
            }

            if (m_application.NetworkProfile.UsedProtocolsFlag == JALBERIO.Common.Network.eProtocolProfiles.LON)
            {
                TranslateLON();
            }

            if (m_application.NetworkProfile.UsedProtocolsFlag == JALBERIO.Common.Network.eProtocolProfiles.BACnet)
            {
                TranslateBACnet();
            }

            TranslateResources();
            TranslateEventsArea();
            TranslateTrendsArea();
            TranslateDescriptors();
            ComputeHeader();
        }
        /// <summary>
        /// Patches the header of each slave control database that TranslateApplicationTables
        /// stored. It reads the existing two-byte checksum, folds in the display CRCs for
        /// Distributed-format slaves, stores those CRCs in the header, and rewrites the checksum.
        /// </summary>
        private void UpdateSlavesHeaders()
        {
            var fwDB = (FwDistributedDatabase)m_fwDb;

            foreach (var devApp in m_application.DeviceApplications)
            {
                string devAppKey = devApp.Key;
                // D1 is the main device; its header is left as its own translator wrote it.
                if (devAppKey == "D1")
                {
                    continue; // Skip main device
                }

                // These defaults are used unchanged when the device has no display of that kind.
                String localeChk = "00000000";
                String remoteChk = "00000000";

                FwDatabase ctrlDB = fwDB.GetControlDatabase(devAppKey);
                var areaCtrl = (DBArea)ctrlDB.GetArea(eDBArea.Control);
                var tableCtrl = (DBTable)areaCtrl.GetTable(eDBTable.Header);

                // The first four hex digits are the CheckSum field at offset 0. For example, a
                // header starting "1A2B" gives 0x1A2B = 6699, which seeds the folding below.
                String oldChk = tableCtrl.GetHexValue().Substring(0, 4);

                int newChk = int.Parse(oldChk, System.Globalization.NumberStyles.HexNumber);

                if (ctrlDB.DBFormat == eCDBApplicationFormat.Distributed)
                {
                    var areaAddr = (DBArea)ctrlDB.GetArea(eDBArea.Address);

                    if (devApp.Displays.Locale != null)
                    {
                        // The first eight hex digits, which are four bytes, of the AreaDescription
                        // table are taken as the display CRC.
                        localeChk = areaAddr.GetTable(eDBTable.AreaDescription).GetHexValue().Substring(0, 8);
                    }

                    if (devApp.Displays.Remote != null)
                    {
                        remoteChk = areaAddr.GetTable(eDBTable.AreaDescription).GetHexValue().Substring(0, 8);
                    }

                    // Each four-byte value is folded into the running checksum, locale first and
                    // then remote, and each result feeds the next call.
                    newChk = FwDatabase.CalculateCheckSum(BaseConverter.HexToByte(localeChk), newChk);
                    newChk = FwDatabase.CalculateCheckSum(BaseConverter.HexToByte(remoteChk), newChk);

                    // The CRC bytes are stored at offset 12 for the remote display and offset 16
                    // for the locale display of the header table.
                    tableCtrl.CopyRange("RemoteDisplayCrc", 12, BaseConverter.HexToByte(remoteChk));
                    tableCtrl.CopyRange("LocaleDisplayCrc", 16, BaseConverter.HexToByte(localeChk));
                }

                // The ushort cast truncates the checksum to 16 bits, and the bytes pass through
                // SwapBytes before they overwrite offset 0. For non-Distributed slaves, the parsed
                // value is written back without any CRC folded in.
                tableCtrl.CopyRange("CheckSum", 0, BaseConverter.SwapBytes(BitConverter.GetBytes((ushort)newChk)));
            }
        }

        private void TranslateTrendsArea()
        {
            // One key retriever is loaded with the network profile, then with every device's
            // profile and all of its application objects, before the trends translator uses it.
            IKeyRetriever keyR = new KeyRetriever();
            keyR.LoadNetworkProfile(m_application.NetworkProfile);

            foreach (var de in m_application.DeviceApplications)
            {
                keyR.LoadDeviceProfile(de.Profile);
                keyR.LoadAppObjects(de.AppObjects, eKeyRetrieverParts.All);
            }

            AreaTranslator translator = new DistrubitedTrendsAreaTranslator(m_fwDb, m_CompilingDictionary, keyR);
            DBArea area = translator.Translate(m_application);
            SetAreaInDatabase(area);
        }

        /// <summary>
        /// Builds the HeaderAreaDescriptorsTable. A single running offset starts after the header,
        /// the pointer and address tables, the reserved descriptor block and the Nvs tables, and
        /// each pTranslateSingleDescriptor call claims its area's size from it. The sizes are read
        /// from tables that earlier TranslateAll steps produced.
        /// </summary>
        private void TranslateDescriptors()
        {
            DBTable.ByteArray n2EX = new DBTable.ByteArray();
            DBTable.ByteArray bacnetTable = new DBTable.ByteArray();
            Dictionary<string, DBTable.ByteArray> dictApps = new Dictionary<string, DBTable.ByteArray>();
            Dictionary<string, DBTable.ByteArray> dictDevices = new Dictionary<string, DBTable.ByteArray>();
            Dictionary<string, DBTable.ByteArray> dictResources = new Dictionary<string, DBTable.ByteArray>();
            Dictionary<string, DBTable.ByteArray> dictAlarms = new Dictionary<string, DBTable.ByteArray>();
            DBTable.ByteArray trends = new DBTable.ByteArray();
            DBTable table = (DBTable)DatabaseFactory.CreateTable(eDBTable.HeaderAreaDescriptorsTable);
            // For example, with m_numAreas = 7 and Nvs tables totalling 200 bytes, the offset is
            // 24 + 16 + 32 + 70 + 200 = 342.
            int offset = DIM_CDB_HEADER + DIM_CDB_HEADER_PTR_TABLES + DIM_CDB_ADDRESS_TABLE + (m_numAreas * DIM_CDB_HEADER_AREA_DESC) +
                    m_fwDb.GetArea(eDBArea.Nvs).GetTable(eDBTable.Resources).Size +
                    m_fwDb.GetArea(eDBArea.Nvs).GetTable(eDBTable.N2TextModules).Size +
                    m_fwDb.GetArea(eDBArea.Nvs).GetTable(eDBTable.NvsEvents).Size +
                    m_fwDb.GetArea(eDBArea.Nvs).GetTable(eDBTable.NvsStrings).Size;
            // Zero is passed as the device-address byte for areas that do not belong to one
            // device.
            byte controlCode = 0;

            // Extra N2
            if (m_fwDb.GetArea(eDBArea.CrossReference).GetTable(eDBTable.N2MapTableExtra).Size > 0)
            {
                // An absent table leaves its ByteArray empty, and that empty array is still
                // appended to the table below.
                n2EX = pTranslateSingleDescriptor(EXT_N2_TABLE, controlCode, ref offset, m_fwDb.GetArea(eDBArea.CrossReference).GetTable(eDBTable.N2MapTableExtra).Size);
            }

            // BACnet
            if (m_fwDb.GetArea(eDBArea.CrossReference).GetTable(eDBTable.BACnet).Size > 0)
            {
                bacnetTable = pTranslateSingleDescriptor(BACNET_TABLE_ID, controlCode, ref offset, m_fwDb.GetArea(eDBArea.CrossReference).GetTable(eDBTable.BACnet).Size);
            }

            // Each DevApp
            foreach (var deviceApp in m_application.DeviceApplications)
            {
                var fwDB = ((FwDistributedDatabase)m_fwDb);
                var db = fwDB.GetControlDatabase(deviceApp.Key);

                // A Standalone-format device contributes its whole database size, while a
                // Distributed one contributes only its Control area.
                int tableSize = 0;
                if (db.DBFormat == eCDBApplicationFormat.Standalone)
                {
                    tableSize = (int)db.Size;
                }
                else
                {
                    tableSize = db.GetArea(eDBArea.Control).GetSize();
                }

                // An odd size is rounded up, so 301 becomes 302, and the next area starts on an
                // even offset.
                if (tableSize % 2 == 1) tableSize++; // Aligned

                // The device key makes each entry name unique, and the descriptor carries that
                // device's logical address.
                dictApps.Add("DeviceApplication " + deviceApp.Key, pTranslateSingleDescriptor((byte)DIM_CDB_ADDRESS_TABLE,
                    (byte)DeviceAddressTranslator.GetDeviceLogicalAddress(m_application, deviceApp.Key),
                    ref offset, tableSize));
            }

            // Resources
            if (m_fwDb.GetArea(eDBArea.Resources).GetSize() > 0)
            {
                // The area is split into two descriptors. For example, an area of 500 bytes with a
                // 120-byte HwRessReferences table gives Resources 380 and ResourcesReference 120,
                // placed back to back.
                int resourcesAreaSize = m_fwDb.GetArea(eDBArea.Resources).GetSize();
                int referencesTableSize = m_fwDb.GetArea(eDBArea.Resources).GetTable(eDBTable.HwRessReferences).Size;

                int resTableSize = resourcesAreaSize - referencesTableSize;

                dictResources.Add("Resources", pTranslateSingleDescriptor((byte)RESOURCES_AREA_TYPE_ID, controlCode, ref offset, resTableSize));
                dictResources.Add("ResourcesReference", pTranslateSingleDescriptor((byte)RES_REFS_AREA_TYPE_ID, controlCode, ref offset, referencesTableSize));
            }

            // Events & Strings
            var alarmsArea = m_fwDb.GetArea(eDBArea.AlarmsPowerUp);
            var trendsArea = m_fwDb.GetArea(eDBArea.Trends);
            // The descriptor order is events, SMS, fax, mail, printer, strings, which is the order
            // in which TranslateEventsArea adds tables. A service descriptor is written only when
            // that service is configured, which is also the only case in which pAddTreatment adds
            // its table.
            if (alarmsArea.GetSize() > 0)
            {
                dictAlarms.Add("EVENT_AREA", pTranslateSingleDescriptor(EVENT_AREA_TYPE_ID, controlCode, ref offset, alarmsArea.GetTable(eDBTable.Events).Size));
                if (m_application.Services[eServiceType.Sms] != null)
                {
                    dictAlarms.Add("SMS", pTranslateSingleDescriptor(SMS_EVENT_AREA_TYPE_ID, controlCode, ref offset, alarmsArea.GetTable(eDBTable.SmsNotifications).Size));
                }
                if (m_application.Services[eServiceType.Fax] != null)
                {
                    dictAlarms.Add("FAX", pTranslateSingleDescriptor(FAX_EVENT_AREA_TYPE_ID, controlCode, ref offset, alarmsArea.GetTable(eDBTable.FaxNotifications).Size));
                }
                if (m_application.Services[eServiceType.Email] != null)
                {
                    dictAlarms.Add("MAIL", pTranslateSingleDescriptor(EMAIL_EVENT_AREA_TYPE_ID, controlCode, ref offset, alarmsArea.GetTable(eDBTable.MailNotifications).Size));
                }
                if (m_application.Services[eServiceType.Printer] != null)
                {
                    dictAlarms.Add("PRINTER", pTranslateSingleDescriptor(PRINTER_EVENT_AREA_TYPE_ID, controlCode, ref offset, alarmsArea.GetTable(eDBTable.PrinterNotifications).Size));
                }
                dictAlarms.Add("STRINGS_AREA", pTranslateSingleDescriptor(STRING_EVENT_AREA_TYPE_ID, controlCode, ref offset, alarmsArea.GetTable(eDBTable.Strings).Size));
            }

            // Trends
            if (trendsArea.GetSize() > 0)
            {
                // Trends are described as a single block covering the whole Trends area.
                trends = pTranslateSingleDescriptor(TRENDLOG_AREA_TYPE_ID, controlCode, ref offset, m_fwDb.GetArea(eDBArea.Trends).GetSize());
            }

            // Displays from each device
            foreach (var deviceApp in m_application.DeviceApplications)
            {
                var fwDB = ((FwDistributedDatabase)m_fwDb);
                var db = fwDB.GetControlDatabase(deviceApp.Key);
                if (db.DBFormat == eCDBApplicationFormat.Distributed)
                {
                    var areaAddr = db.GetArea(eDBArea.Address);
                    // The locale and remote descriptors both use this one rounded AreaDescription
                    // size.
                    int tableSize = areaAddr.GetTable(eDBTable.AreaDescription).Size;
                    if (tableSize % 2 == 1) tableSize++; // Aligned

                    if (deviceApp.Displays.Locale != null)
                    {
                        dictDevices.Add("Display Locale " + deviceApp.Key, pTranslateSingleDescriptor(INT_DISPLAY_AREA_TYPE_ID,
                            (byte)DeviceAddressTranslator.GetDeviceLogicalAddress(m_application, deviceApp.Key),
                            ref offset, tableSize));
                    }
                    if (deviceApp.Displays.Remote != null)
                    {
                        dictDevices.Add("Display Remote " + deviceApp.Key, pTranslateSingleDescriptor(REM_DISPLAY_AREA_TYPE_ID,
                            (byte)DeviceAddressTranslator.GetDeviceLogicalAddress(m_application, deviceApp.Key),
                            ref offset, tableSize));
                    }
                }
                else
                {
                    // Displays on non-Distributed databases get zero-size descriptors, so the
                    // offset does not move.
                    int tableSize = 0;
                    if (deviceApp.Displays.Locale != null)
                    {
                        dictDevices.Add("Display Locale " + deviceApp.Key, pTranslateSingleDescriptor(INT_DISPLAY_AREA_TYPE_ID,
                            (byte)DeviceAddressTranslator.GetDeviceLogicalAddress(m_application, deviceApp.Key),
                            ref offset, tableSize));
                    }
                    if (deviceApp.Displays.Remote != null)
                    {
                        dictDevices.Add("Display Remote " + deviceApp.Key, pTranslateSingleDescriptor(REM_DISPLAY_AREA_TYPE_ID,
                            (byte)DeviceAddressTranslator.GetDeviceLogicalAddress(m_application, deviceApp.Key),
                            ref offset, tableSize));
                    }
                }
            }

            // Descriptors are appended in this grouping. It differs from the order in which
            // offsets were handed out above, where displays took their offsets after trends.
            table.AddBytes("N2 Extended", n2EX);
            table.AddBytes("BACnet", bacnetTable);
            foreach (var key in dictApps.Keys)
            {
                table.AddBytes(key, dictApps[key]);
            }
            foreach (var key in dictDevices.Keys)
            {
                table.AddBytes(key, dictDevices[key]);
            }
            foreach (var key in dictResources.Keys)
            {
                table.AddBytes(key, dictResources[key]);
            }
            foreach (var key in dictAlarms.Keys)
            {
                table.AddBytes(key, dictAlarms[key]);
            }

            table.AddBytes("Trends", trends);

            SetTableInDatabase(table);
        }

        /// <summary>
        /// Serializes one descriptor with area ID, device address, offset and size into a fresh
        /// table. It then advances the caller's offset by the size. For example, offset 342 with
        /// size 100 produces a descriptor pointing at 342 and leaves 442 for the next call.
        /// </summary>
        private DBTable.ByteArray pTranslateSingleDescriptor(byte areaID, byte devAddress, ref int offset, int areaSize)
        {
            DBTable table = (DBTable)DatabaseFactory.CreateTable(eDBTable.HeaderAreaDescriptorsTable);
            table.Add("Area ID", areaID);
            table.Add("devAddress", devAddress);
            table.AddNumber("Offset", offset);
            table.AddNumber("Size", areaSize);

            offset += areaSize;
            return table.GetByteArray();
        }
        private void TranslateResources()
        {
            // The resources area is built only when the application has at least one service or
            // resource; otherwise its size stays as it was and TranslateDescriptors skips it.
            if (m_application.Services.Count > 0 || m_application.Resources.Count > 0)
            {
                DistrubitedResourcesAreaTranslator resourcesTranslator = new DistrubitedResourcesAreaTranslator(m_fwDb);
                DBArea resourcesArea = resourcesTranslator.Translate(m_application);
                SetAreaInDatabase(resourcesArea);
            }

        }

        public override void TranslateN2()
        {
            // The text-modules table is padded with ParifyLength before it is stored. The extra
            // map table is stored as translated.
            TableTranslator translatorN2 = new N2Translator(m_fwDb, eDBTable.N2TextModules);
            DBTable tableN2 = translatorN2.Translate(m_application);
            tableN2.ParifyLength();
            SetTableInDatabase(tableN2);

            translatorN2 = new N2Translator(m_fwDb, eDBTable.N2MapTableExtra);
            tableN2 = translatorN2.Translate(m_application);
            SetTableInDatabase(tableN2);
        }
        /// <summary>
        /// Adds header fields and pointers, then the CRC over the profile check, with the checksum
        /// calculated last, after all other header fields are written.
        /// </summary>
        protected override void ComputeHeader()
        {
            m_fwDb.AddHeader(m_familyID, m_applicationID, m_programID, m_customerID);
            m_fwDb.AddPointers();
            m_fwDb.CalculateCRC(GetProfileCheck());
            m_fwDb.CalculateChecksum();
        }

        /// <summary>
        /// Assembles the AlarmsPowerUp area. Its tables are the events table, one notification
        /// table per configured service, and the shared string table; TranslateDescriptors later
        /// reads their sizes in this same order.
        /// </summary>
        private void TranslateEventsArea()
        {

            AreaTranslator translator = new EventsAreaTranslator(m_fwDb, m_CompilingDictionary);
            // Event definitions come only from the first device application.
            DBArea eventsArea = translator.Translate(new EventsAreaTranslator.EventInfo(m_application, m_application.DeviceApplications[0]));
            DBArea area = new DBArea(eDBArea.AlarmsPowerUp);

            DBTable table = ((DBTable)DatabaseFactory.CreateTable(eDBTable.Events));
            // When the events translator returns null, an empty Events table is still added, so
            // the area always has one.
            if (eventsArea != null)
            {
                table.AddBytes("Events", eventsArea.GetBytes()); table.ParifyLength(); // Padding, if needed.
            }
            area.AddTable(table);

            //Notifications
            DBArea notificationDBArea = m_ServicesTranslator.TranslateEventsNotifications(m_application);
            pAddTreatment(area, notificationDBArea, m_application.Services[eServiceType.Sms], eDBTable.SmsNotifications);
            pAddTreatment(area, notificationDBArea, m_application.Services[eServiceType.Fax], eDBTable.FaxNotifications);
            pAddTreatment(area, notificationDBArea, m_application.Services[eServiceType.Email], eDBTable.MailNotifications);
            pAddTreatment(area, notificationDBArea, m_application.Services[eServiceType.Printer], eDBTable.PrinterNotifications);

            // String Area
            pAddStrings(area);
            SetAreaInDatabase(area);
        }

        /// <summary>
        /// Only the BACnet table is taken from the translated area; it is padded and stored on its
        /// own.
        /// </summary>
        private void TranslateBACnet()
        {
            BACnetTranslator translator = new BACnetTranslator(m_fwDb, m_CompilingDictionary);
            DBArea bacnetArea = translator.Translate(m_application);
            DBTable bacnetTable = (DBTable)bacnetArea.GetTable(eDBTable.BACnet);
            bacnetTable.ParifyLength();
            SetTableInDatabase(bacnetTable);
        }

        private void pAddStrings(DBArea eventsArea)
        {
            eventsArea.AddTable((DBTable)m_ServicesTranslator.GetStringTable());
        }
        /// <summary>
        /// Copies the notification table for a service into the events area only when that service
        /// is configured.
        /// </summary>
        private void pAddTreatment(DBArea eventsArea, DBArea oEventNotificationArea, IService oService, eDBTable dbTableType)
        {
            if (oService != null)
            {
                DBTable table = ((DBTable)oEventNotificationArea.GetTable(dbTableType));

                table.ParifyLength(); // Padding, if needed.
                eventsArea.AddTable(table);
            }
        }

        private void TranslateCrossReferenceTable()
        {
            CrossReferenceTableTranslator translator = new CrossReferenceTableTranslator(m_fwDb, m_CompilingDictionary);
            DBTable table = translator.Translate(m_application);
            SetTableInDatabase(table);
        }

        private void TranslateArrayStruct()
        {
            ArrayStructTableTranslator translator = new ArrayStructTableTranslator(m_fwDb, m_CompilingDictionary);
            DBTable table = translator.Translate(m_application);
            SetTableInDatabase(table);
        }

        private void TranslateDeviceAddress()
        {
            TableTranslator translator = new DeviceAddressTranslator(m_fwDb);
            DBTable table = translator.Translate(m_application);
            SetTableInDatabase(table);
        }

        /// <summary>
        /// Each device application is compiled by its own slave translator. That translator is
        /// forced to the distributed application and customer IDs and run in full, and its result
        /// is stored under the device key for the later steps to read.
        /// </summary>
        private void TranslateApplicationTables()
        {
            foreach (var devApp in m_application.DeviceApplications)
            {
                var trans = pGetTranslator(devApp);

                //Assign same ControlID to Control DBApp, Display DBApp and Main DBApp
                trans.ForceApplicationID(m_applicationID);

                trans.ForceCustomerID(m_customerID);

                trans.TranslateAll();

                FwDatabase translatedDB = trans.GetResult();

                var fwDB = (FwDistributedDatabase)m_fwDb;

                fwDB.SetControlDatabase(devApp.Key, translatedDB);

            }
        }

        /// <summary>
        /// Counts the descriptors TranslateDescriptors will write. For example, one device, N2Open
        /// only, events with SMS only, no resources or trends, and a locale display gives 1 control
        /// + 1 N2 + 1 app + 3 events/SMS/strings + 1 display = 7.
        /// </summary>
        private void pCalculateNumAreas()
        {
            // Variable areas
            m_numAreas = 1; // Control Area

            // Protocols are tested here as bit flags, whereas TranslateAll compares the whole flag
            // value.
            if ((m_application.NetworkProfile.UsedProtocolsFlag & JALBERIO.Common.Network.eProtocolProfiles.N2Open) == JALBERIO.Common.Network.eProtocolProfiles.N2Open)
            {
                m_numAreas++; // N2Extended
            }

            if ((m_application.NetworkProfile.UsedProtocolsFlag & JALBERIO.Common.Network.eProtocolProfiles.BACnet) == JALBERIO.Common.Network.eProtocolProfiles.BACnet)
            {
                m_numAreas++; // BACnet
            }

            m_numAreas += this.m_application.DeviceApplications.Count; // Apps

            // Resources, events and trends are counted from the first device application only.
            if (m_application.DeviceApplications[0].Device.SupportedHwResources != null &&
                m_application.DeviceApplications[0].Device.SupportedHwResources.Count > 0)
            {
                m_numAreas += 2; // Resources & Resources Refernces
            }

            if (m_application.DeviceApplications[0].Events.Count > 0)
            {
                m_numAreas++; // ALARMS/EVEN AREA
                if (m_application.Services[eServiceType.Sms] != null)
                {
                    m_numAreas++;
                }
                if (m_application.Services[eServiceType.Fax] != null)
                {
                    m_numAreas++;
                }
                if (m_application.Services[eServiceType.Email] != null)
                {
                    m_numAreas++;
                }
                if (m_application.Services[eServiceType.Printer] != null)
                {
                    m_numAreas++;
                }
                m_numAreas++; // STRINGS_AREA
            }

            if (m_application.DeviceApplications[0].TrendContainer.Trends.Count > 0)
            {
                m_numAreas++; // Trends
            }

            // Each device adds one area per locale or remote display, as TranslateDescriptors
            // writes them.
            foreach (var dev in m_application.DeviceApplications)
            {
                if (dev.Displays.Locale != null)
                {
                    m_numAreas++;//Interno
                }

                if (dev.Displays.Remote != null)
                {
                    m_numAreas++;//Externo
                }
            }
        }

        /// <summary>
        /// Intermediate devices get an IntermediateTranslator, and Standalone or Zonemaster devices
        /// get a StandaloneTranslator, both created as slaves; any other device type returns null.
        /// </summary>
        private Translator pGetTranslator(IDeviceApplication devApp)
        {
            Translator translator = null;


            switch (devApp.Device.DeviceType)
            {
                case JALBERIO.Common.Devices.eDeviceType.Intermediate: translator = new IntermediateTranslator(m_application, devApp, true); break;
                case JALBERIO.Common.Devices.eDeviceType.Standalone:
                case JALBERIO.Common.Devices.eDeviceType.Zonemaster: translator = new StandaloneTranslator(m_application, devApp, true); break;
            }
            return translator;
        }

    }
}
