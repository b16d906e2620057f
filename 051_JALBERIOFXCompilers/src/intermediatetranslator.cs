/*
 * Builds the flash database image for a standalone device. Area translators for events, trends,
 * services, hardware resources, N2 objects, testing, BACnet and displays produce areas; their
 * fixed parts go into an archive area and their variable parts into a variable area. Each of those
 * two areas gets a header and a descriptor table, and an outer area wrapping both gets its own,
 * which are then moved into a barcode area. The barcode, archive and variable areas, plus a
 * six-byte header holding total size and checksum, form the area stored with SetAreaInDatabase. In
 * slave mode only events, trends and displays are added.
 */
using System;
using JALBERIO.Common.Application;
using JALBERIO.Common.Application.Compiler;
using JALBERIO.Common.Network;
using JALBERIO.Common.Types;
using JALBERIO.FX.Common;
using JALBERIO.FX.Common.Database;
using JALBERIO.FX.Compilers.Translators;
using JALBERIO.Utilities.Converters;

namespace JALBERIO.FX.Compilers
{
    /// <summary>
    /// Overrides only the extended-area step of StandaloneTranslator.
    /// </summary>
    public class IntermediateTranslator : StandaloneTranslator
    {
        private const int MAX_DIM_CHK = 0x10000;
        private const short GLOBAL_FIXED_AREA_ID = 62;
        private const short GLOBAL_VARIABLE_AREA_ID = 63;

        /// <summary>
        /// Field widths in bytes for the header and descriptor layout: checksum 2, size 4,
        /// descriptor count 1, descriptor type 1. A descriptor is 10 bytes: 1-byte id, 1-byte
        /// descriptor size, 4-byte area size and 4-byte area offset.
        /// </summary>
        private const int DIM_CHECKSUM = 2;
        private const int DIM_PARAGRAPH_SIZE = 4;
        private const int DIM_NUM_OF_DESCRIPTORS = 1;
        private const int DIM_DESCRIPTORS_TYPE = 1;
        private const int DIM_DESCRIPTOR = 10;
        private const int DIM_AREA_SIZE = 4;
        private const int DIM_AREA_OFFSET = 4;

        /// <summary>
        /// Both constructors only forward their arguments to StandaloneTranslator; the second also
        /// passes a forced application format.
        /// </summary>
        public IntermediateTranslator(IApplication app, IDeviceApplication devApp, bool isSlave)
            : base(app, devApp, isSlave)
        { }

        public IntermediateTranslator(IApplication app, IDeviceApplication devApp, bool isSlave, eCDBApplicationFormat forcedFormat)
            : base(app, devApp, isSlave, forcedFormat)
        { }


        #region Protected Methods

        /// <summary>
        /// Standalone flash database contains the following areas:
        /// Fixed global area, Descriptors table + subareas.
        /// FixedGlobalEeprom = [Descriptors table + subareas]
        /// </summary>
        protected override void TranslateExtendedArea()
        {
            // Collects the fixed parts of every translated feature. It and varArea are compiled
            // separately and become the sub-areas of flashDb.
            JALBERIO.FX.Common.Database.DBExtendedArea archiveArea = 
                new DBExtendedArea(0, eDBArea.FlashGlobalArea);
			
            // Collects the variable parts. When it ends up empty, it is left out of flashDb and so
            // gets no descriptor.
            JALBERIO.FX.Common.Database.DBExtendedArea varArea =
                new DBExtendedArea(1, eDBArea.GlobalVariableEeprom);
            
            //Events translation
            AreaTranslator eventsAreaTranslator = new EventsAreaTranslator(this.m_fwDb, m_CompilingDictionary);
            DBArea eventsArea = 
                eventsAreaTranslator.Translate(new EventsAreaTranslator.EventInfo(m_application, m_MainDeviceApplication));
            // A null result adds no events area.
            if (eventsArea != null)
            {
                archiveArea.AddArea(eventsArea);
            }

            //Trends Translation

            IKeyRetriever keyRetriever = new KeyRetriever();
            // The key retriever is loaded from the network profile and from the first device
            // application's profile and objects, with all key parts, before the trends translator
            // receives it.
            keyRetriever.LoadNetworkProfile(this.m_application.NetworkProfile);
			keyRetriever.LoadDeviceProfile(m_application.DeviceApplications[0].Profile);
			keyRetriever.LoadAppObjects(m_application.DeviceApplications[0].AppObjects, eKeyRetrieverParts.All);
            AreaTranslator trendsAreaTranslator = new TrendsAreaTranslator(this.m_fwDb, m_CompilingDictionary, keyRetriever);

            DBArea trendsArea = 
                trendsAreaTranslator.Translate(new TrendsAreaTranslator.TrendsInfo(m_application, m_MainDeviceApplication));
            if (trendsArea != null)
            {
                // The trends result is split: its fixed area joins the archive and its variable
                // area joins varArea.
                archiveArea.AddArea((DBArea)trendsArea.GetArea(eDBArea .TrendsFixedArea));
                varArea.AddArea((DBArea)trendsArea.GetArea(eDBArea .TrendsVariableArea ));
            }

            //Services translation
            if ((!m_IsSlave) && (m_MainDeviceApplication.Device.SupportedServices.Count > 0))
            {
                // Services run only for a master whose device lists at least one supported
                // service. The SMS fixed and variable data areas are split in the same way.
                AreaTranslator servicesAreaTranslator =
                    new ServicesAreaTranslator(this.m_fwDb);
                DBArea servicesArea =
                    servicesAreaTranslator.Translate(m_application);

                if (servicesArea != null)
                {
                    archiveArea.AddArea((DBArea)servicesArea.GetArea(eDBArea.SmsFixedDataArea));
                    varArea.AddArea((DBArea)servicesArea.GetArea(eDBArea .SmsVariableDataArea));
                }
            }

            //Hardware resources translation
            AreaTranslator hwResourcesAreaTranslator =
                    new HwResourcesAreaTranslator(this.m_fwDb);
            // Hardware resources are translated even in slave mode, but the result is added only
            // when not a slave.
            DBArea hwResourcesArea = hwResourcesAreaTranslator.Translate(m_application);
            
            if ((!m_IsSlave) && (hwResourcesArea != null))
            {
                archiveArea.AddArea((DBArea)hwResourcesArea.GetArea(eDBArea.HwResourcesFixed));
                varArea.AddArea((DBArea)hwResourcesArea.GetArea(eDBArea.HwResourcesVariable));
            }

            // For a master, exactly one of this N2 block and the BACnet block below runs,
            // depending on whether the protocol flag equals BACnet.
            if ((!m_IsSlave) &&
                (this.m_application.NetworkProfile.UsedProtocolsFlag != eProtocolProfiles.BACnet))
            {
                TableTranslator n2Translator = 
                    new N2Translator(this.m_fwDb, eDBTable.FlashN2ObjectsTable);
                DBTable n2Table = n2Translator.Translate(m_application);

                //Create an extended table
                DBArea n2Area = new DBExtendedArea (76, eDBArea .FlashN2ObjectsArea);
                // Wrapping the N2 table in an extended area lets it sit among the archive's
                // sub-areas and receive a descriptor.
                n2Area.AddTable(n2Table);
                archiveArea.AddArea(n2Area);
            }

            //Add Test Master Block Area (just for fpd and excludes dataviewers)
            if (!m_IsSlave)
            {
                // The testing area is added only for a master, and only when the translator
                // returns a non-null area.
                AreaTranslator testingAreaTranslator =
                        new TestingAreaTranslator(this.m_fwDb, m_CompilingDictionary);

                DBArea testingArea = testingAreaTranslator.Translate(this.m_MainDeviceApplication);
                if (testingArea != null)
                {
                    archiveArea.AddArea(testingArea);
                }
            }

            if ((!m_IsSlave) && (this.m_application.NetworkProfile.UsedProtocolsFlag == eProtocolProfiles.BACnet))
            {
                {
                    AreaTranslator bacnetTranslator =
                        new BACnetTranslator(this.m_fwDb, m_CompilingDictionary);

                    DBArea bacnetArea = bacnetTranslator.Translate(this.m_application);
                    if (bacnetArea != null)
                    {
                        // BACnet objects go into the archive and the BACnet service list into
                        // varArea.
                        archiveArea.AddArea((DBArea)bacnetArea.GetArea(eDBArea.BACnetObjects));
                        varArea.AddArea((DBArea)bacnetArea.GetArea(eDBArea.BACnetSvcList));
                    }
                }
            }

            //Display translation
            AreaTranslator displayTranslator =
                  new DisplayTranslator(this.m_fwDb, m_CompilingDictionary, false);

            // One DisplayTranslator serves both displays. Each present display adds its flash area
            // to the archive and its variable EEPROM area to varArea.
            if (this.m_MainDeviceApplication.Displays.Locale != null)
            {
                DBArea localDisplayArea =
                    displayTranslator.Translate(this.m_MainDeviceApplication.Displays.Locale);
                archiveArea.AddArea((DBArea)localDisplayArea.GetArea(eDBArea.FlashDisplayLocalArea));
                varArea.AddArea((DBArea)localDisplayArea.GetArea(eDBArea.VariableDisplayLocalEeprom));
            }

            if (this.m_MainDeviceApplication.Displays.Remote != null)
            {
                DBArea remoteDisplayArea =
                        displayTranslator.Translate(this.m_MainDeviceApplication.Displays.Remote);
                archiveArea.AddArea((DBArea)remoteDisplayArea.GetArea(eDBArea.FlashDisplayRemoteArea));
                varArea.AddArea((DBArea)remoteDisplayArea.GetArea(eDBArea.VariableDisplayRemoteEeprom));
            }

            // Compiling these two areas adds their header and descriptor tables, which changes
            // their sizes. They must therefore be compiled before flashDb's descriptors record
            // those sizes.
            CompileGlobalArea(archiveArea, false);
			CompileGlobalArea(varArea, false);
			
			DBExtendedArea flashDb =
                    new DBExtendedArea(0, eDBArea.FixedEeprom);
			flashDb.AddArea(archiveArea);
			// When the variable area is empty it is left out, so flashDb then has one descriptor
			// instead of two.
			if (varArea.GetSize() > 0)
				flashDb.AddArea (varArea);
			
			// flashDb is compiled last, and excludeSubarea true is passed on to its GetSize and
			// CalculateChecksum calls.
			CompileGlobalArea(flashDb, true);
			
            //Create unique area containing Descriptors table and all subareas
            //Needed for FW management
            DBExtendedArea barcodeArea =
                    new DBExtendedArea(0,eDBArea .BarcodeArea );
            // The barcode area takes flashDb's header and descriptor tables. With two sub-areas
            // that is 8 + 2*10 = 28 bytes, which equals the first offset written into flashDb's
            // descriptors. The archive therefore starts right after the barcode tables.
            barcodeArea.AddTable((DBTable)flashDb.GetTable(eDBTable.FlashFixedEeprom));			
            barcodeArea.AddTable((DBTable)flashDb.GetTable(eDBTable .FlashDescriptorsTable ));
            
            // The areas are added in the order barcode, archive, variable, matching the offsets
            // the descriptors hold.
            DBExtendedArea areaToHex = new DBExtendedArea(0, eDBArea.FixedEeprom);
            areaToHex.AddArea(barcodeArea);
            areaToHex.AddArea(archiveArea);
            areaToHex.AddArea(varArea);
			
			// Outer header, filled at offset 0 with a 2-byte checksum and at offset 2 with a
			// 4-byte size.
			DBTable headerTable = (DBTable)DatabaseFactory.CreateTable(eDBTable.FlashFixedEeprom, 6, 2);
			
			// The total counts the 4-byte size field and the three areas, but not the checksum.
			// For example, areas of 28, 500 and 40 bytes give 4 + 28 + 500 + 40 = 572.
			int totalSizeForChecksum = DIM_PARAGRAPH_SIZE  + barcodeArea.GetSize() + archiveArea.GetSize() + varArea.GetSize();
			headerTable.CopyRange("Size", 2, BaseConverter.SwapBytes(BitConverter.GetBytes(totalSizeForChecksum)));
			
			// The header is added before the checksum is computed, so its Size bytes are already
			// in place when the checksum is taken.
			areaToHex.AddTable(headerTable);
			
            ushort checksum = areaToHex.CalculateChecksum();
            // Nothing is written after the checksum except the checksum itself; changing any area
            // or the Size field afterwards would leave it stale.
            headerTable.CopyRange ("CheckSum", 0, BaseConverter.SwapBytes(BitConverter.GetBytes(checksum)));

            this.SetAreaInDatabase(areaToHex);
        }
        #endregion

        #region Private Methods
        /// <summary>
        /// Gives a non-empty extended area a header and a descriptor table, then fills the header:
        /// checksum at 0, size at 2, descriptor count at 6 and type 0 at 7.
        /// </summary>
        private void CompileGlobalArea(DBExtendedArea oExtendedArea, bool excludeSubarea)
        {
            // An empty area gets no header or descriptors and stays empty.
            if (oExtendedArea.GetSize() > 0)
            {
                DBTable descriptorTable = this.InnerCompileGlobalArea(oExtendedArea);
                
                // The size is read after InnerCompileGlobalArea has added both tables, so it
                // includes them.
                int totalAreaSize = oExtendedArea.GetSize(excludeSubarea);

                // The stored size is the area size minus 2, the width of the checksum field. For
                // example, a 120-byte area records 118.
                descriptorTable.CopyRange("Size", 2,
                        BaseConverter.SwapBytes(BitConverter.GetBytes(totalAreaSize - 2)));

                // The count covers every sub-area and is cast to a single byte.
                descriptorTable.CopyRange("Number of descriptors", 6,
                     new byte[] { (byte)oExtendedArea.SubAreas.Count });

                descriptorTable.CopyRange("Type", 7,
                     new byte[] { 0x00 });
                // The checksum is taken after size, count and type are written, so their final
                // values are what it sees.
                ushort checksum = oExtendedArea.CalculateChecksum(excludeSubarea);

                descriptorTable.CopyRange("CheckSum", 0,
                            BaseConverter.SwapBytes(BitConverter.GetBytes(checksum)));
            }
        }
        
        /// <summary>
        /// Adds the header table and then the descriptor table to the area, and returns the header
        /// for CompileGlobalArea to fill. The header must come first because
        /// TranslateDescriptorsTable places the first sub-area after 8 header bytes plus the
        /// descriptors.
        /// </summary>
        private DBTable InnerCompileGlobalArea(DBExtendedArea oExtendedArea)
        {
            DBTable headerTable = (DBTable)JALBERIO.FX.Common.Database.DatabaseFactory.CreateTable(
               eDBTable.FlashFixedEeprom , 8, 2);

            oExtendedArea.AddTable(headerTable);


            DBTable descriptorsTable = TranslateDescriptorsTable(oExtendedArea);
            oExtendedArea.AddTable(descriptorsTable);

            return headerTable;
        }

        /// <summary>
        /// Inserts the descriptor table with all the subareas information.
        /// </summary>
        /// <param name="area">The extended area inside which do all the work.</param>
        private static DBTable TranslateDescriptorsTable(DBExtendedArea area)
        {
            // The first offset is 8 header bytes plus 10 per sub-area, so three sub-areas give 2 +
            // 4 + 1 + 1 + 30 = 38. Each later offset adds the previous sub-area's size, so a
            // 200-byte first sub-area puts the next at 238.
            DBTable descriptorsTable = (DBTable)DatabaseFactory.CreateTable(eDBTable.FlashDescriptorsTable);
            //First descriptor offset = Checksum + size of Paragraph + Number of descriptors + Type of desriptor
            int nextDescriptorAreaOffset = DIM_CHECKSUM + DIM_PARAGRAPH_SIZE + DIM_NUM_OF_DESCRIPTORS
                + DIM_DESCRIPTORS_TYPE + (DIM_DESCRIPTOR * area.SubAreas.Count);

            foreach (DBArea subArea in area.SubAreas)
            {
                DBExtendedArea subExtendedArea = subArea as DBExtendedArea;

                // Only extended sub-areas get a descriptor and move the offset forward.
                if (subExtendedArea != null)
                {
                    string subAreaType = subExtendedArea.AreaType.ToString();
                    // Each descriptor holds the id and the constant 10 as single bytes, then the
                    // size and offset as the four bytes of an int each passed through
                    // BaseConverter.SwapBytes, for 10 bytes in all.
                    descriptorsTable.Add(subAreaType + " Id", (byte)subExtendedArea.AreaId);
                    descriptorsTable.Add(subAreaType + " Descriptor Size", (byte)DIM_DESCRIPTOR);
                    int subSize = subExtendedArea.GetSize();
                    descriptorsTable.AddBytes(subAreaType + " Area Size",
                        BaseConverter.SwapBytes(BitConverter.GetBytes(subSize)));
                    descriptorsTable.AddBytes(subAreaType + " Area Offset",
                        BaseConverter.SwapBytes(BitConverter.GetBytes(nextDescriptorAreaOffset)));

                    nextDescriptorAreaOffset += subSize;
                }
            }

            return descriptorsTable;
        }

        private void UpdateHeader()
        {
        }
        #endregion
    }
}
