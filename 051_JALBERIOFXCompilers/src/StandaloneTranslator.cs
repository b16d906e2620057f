/*
 * Compiles one device application into a single control database. The main area holds control
 * logic and, unless the translator is a slave, the N2 and LON tables. Header fields, pointers, CRC
 * and checksum are then computed, and the display AreaDescription tables are added afterwards.
 * DistributedTranslator creates this class with isSlave set to true.
 */
using JALBERIO.FX.Common;
using JALBERIO.FX.Common.Database;
using JALBERIO.FX.Compilers.Translators;
using JALBERIO.Common.Application;
using JALBERIO.Common.Network;
using JALBERIO.Common.Application.Compiler;

namespace JALBERIO.FX.Compilers
{
    /// <summary>
    /// Translates the whole database for LON, N2 & Display applications
    /// </summary>
    public class StandaloneTranslator : Translator
    {
        /// <summary>
        /// isSlave is handed to the base translator; TranslateMainArea tests m_IsSlave to skip the
        /// protocol tables.
        /// </summary>
        public StandaloneTranslator(IApplication app, IDeviceApplication devApp, bool isSlave) : base(app, devApp, isSlave) { }
        public StandaloneTranslator(IApplication app, IDeviceApplication devApp, bool isSlave, JALBERIO.Common.Types.eCDBApplicationFormat forcedFormat) : base(app, devApp, isSlave, forcedFormat) { }

        /// <summary>
        /// Method used to translate all the areas/tables of the database, and generates the resulting database
        /// </summary>
        public override void TranslateAll()
        {
            // The header is computed before TranslateExtendedArea runs, so the display tables are
            // added after the CRC and checksum are calculated.
            TranslateMainArea();
            ComputeHeader();
            TranslateExtendedArea();
        }

        /// <summary>
        /// Procedure used to calculate and add the checksum + size fields
        /// </summary>
        protected override void ComputeHeader()
        {
            m_fwDb.AddHeader(m_familyID, m_applicationID, m_programID, m_customerID);
            m_fwDb.AddPointers();
            m_fwDb.CalculateCRC(GetProfileCheck());
            m_fwDb.CalculateChecksum();
        }

        protected virtual void TranslateMainArea()
        {
            base.TranslateControlLogic();
            if (!m_IsSlave)     // Cuando no es Slave / other..
            {
                
                // These are whole-value comparisons: N2 is built for any profile other than
                // exactly BACnet, and LON only for exactly LON.
                if (m_application.NetworkProfile.UsedProtocolsFlag != eProtocolProfiles.BACnet)
                {
                    base.TranslateN2();
                }

                if (m_application.NetworkProfile.UsedProtocolsFlag == eProtocolProfiles.LON)
                {
                    TranslateLON();
                }
            }
        }

        protected virtual void TranslateExtendedArea()
        {            
            DisplayTranslator translator = null;
            DBArea dbAreas = null;
            DBArea dbAreal = null;

            // One display translator serves both displays, and its flag is true only for
            // Zonemaster devices. From each translated display only the AreaDescription table is
            // stored, remote first and then locale.
            translator = new DisplayTranslator(m_fwDb, m_CompilingDictionary, (m_MainDeviceApplication.Device.DeviceType == JALBERIO.Common.Devices.eDeviceType.Zonemaster));
            if (m_MainDeviceApplication.Displays.Remote != null)
            {
                dbAreas = translator.Translate(m_MainDeviceApplication.Displays.Remote);
                SetTableInDatabase((DBTable)dbAreas.GetTable(eDBTable.AreaDescription));
            }

            if (m_MainDeviceApplication.Displays.Locale != null)
            {
                dbAreal = translator.Translate(m_MainDeviceApplication.Displays.Locale);
                SetTableInDatabase((DBTable)dbAreal.GetTable(eDBTable.AreaDescription));
            }
        }
    }
}
