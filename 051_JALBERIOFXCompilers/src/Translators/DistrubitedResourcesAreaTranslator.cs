/*
 * Compiles the application's services (mail, fax, printer, SMS, web) and hardware resources
 * (modem, RS232) into a resources database area built from four tables: a header, one fixed-size
 * block per resource, a variable-length data block, and a reference table. Translate first adds up
 * the fixed block sizes to learn where variable data will begin. Each per-type method then writes
 * fixed entries that hold absolute offsets (start of variable data plus the current variable table
 * size) into the variable data it appends. Alongside those offsets, it records positions relative
 * to the variable table in the reference table through the helper. Contact names are appended
 * after all resources, then the reference table gets its leading count and the header is filled
 * in. The sizes summed in pCalculateFixedAreaSize must match what the translate methods write, and
 * each offset must be read before the bytes it points at are appended.
 */
using System.Collections.Generic;
using JALBERIO.Common.Application;
using JALBERIO.Common.Application.Compiler;
using JALBERIO.Common.AddressBook;
using JALBERIO.Common.Items;
using JALBERIO.Common.Resources;
using JALBERIO.Common.Services;
using JALBERIO.FX.Common.Database;
using JALBERIO.Utilities.DesignByContract;
using JALBERIO.Utilities.Converters;

namespace JALBERIO.FX.Compilers.Translators
{
    /// <summary>
    /// m_helper and m_numDisplayableParameter carry state between the steps of one Translate call,
    /// so the private methods only work when called from it in its order.
    /// </summary>
    public class DistrubitedResourcesAreaTranslator : AreaTranslator
    {
        /// <summary>
        /// Bytes ahead of the fixed blocks: Version and NumRes bytes plus the VarDataOffset and
        /// VarDataSize numbers, which at two bytes per number make 6; added to the fixed-area total
        /// to find where variable data begins.
        /// </summary>
        private const short RESOURCE_AREA_HEADER_SIZE   = 6 ;

        /// <summary>
        /// Each fixed-block size must equal the bytes that type's translate method writes to the
        /// fixed table, or every later offset shifts. Mail's 20 is ten single-byte entries
        /// (counting the ID as one byte) plus five two-byte offsets.
        /// </summary>
        private const byte MAIL_FIXEDAREA_SIZE          = 20;
        private const byte FAX_FIXEDAREA_SIZE           = 10;
        private const byte SMS_FIXEDAREA_SIZE           = 10;
        private const byte PRINTER_FIXEDAREA_SIZE       = 4 ;
        private const byte MODEM_FIXEDAREA_SIZE         = 10;
        private const byte RS232_FIXEDAREA_SIZE         = 4 ;
        private const byte WEB_FIXEDAREA_SIZE           = 8 ;

        /// <summary>
        /// Descriptor length handed to the helper for each phone-number entry in fax, mail and SMS
        /// address books and for the SMS service-center number.
        /// </summary>
        public const int PHONE_NUMBER_DESCRIPTOR_SIZE = 32;


        /// <summary>
        /// Rebuilt from the ServicesInfo at the start of each Translate and used by every per-type
        /// method to encode strings, retry bytes, address books and references.
        /// </summary>
        private ResourcesAndServicesHelper m_helper;

        /// <summary>
        /// Passed by ref to every TranslateReference and address-book helper call so they can raise
        /// it; written into the reference table's first entry once all references exist.
        /// </summary>
        private byte                m_numDisplayableParameter;

        public DistrubitedResourcesAreaTranslator(FwDatabase db)
            :base(db)
        {
        }

        public override DBArea Translate(object source)
        {
            IApplication application = source as IApplication;
            // The as-cast yields null instead of throwing, so anything other than an IApplication
            // fails here.
            Check.Assert(application != null, "The source must be an IApplication");
            DBArea resourcesArea     = new DBArea (eDBArea.Resources);

            /* Create the tables for the three different variable length sections */
            DBTable oHeader          = (DBTable)DatabaseFactory.CreateTable(eDBTable.DistributedResourceHeader);
            // Tables are added in area order: header, fixed blocks, variable data, then
            // references.
            resourcesArea.AddTable (oHeader);

            DBTable oFixedSizeTable  = (DBTable)DatabaseFactory.CreateTable(eDBTable.DistributedResourceFixedSizeAreas);
            resourcesArea.AddTable(oFixedSizeTable);

            DBTable oVarLengthTable  = (DBTable)DatabaseFactory.CreateTable(eDBTable.DistributedResourceVariableAreas);
            resourcesArea.AddTable (oVarLengthTable);

            DBTable referenceTable   = (DBTable)DatabaseFactory.CreateTable(eDBTable.ResourcesReferences);
            resourcesArea.AddTable(referenceTable);

            ServicesInfo servicesInfo = new ServicesInfo(application);
            m_helper                 = new ResourcesAndServicesHelper(servicesInfo);

            short VariableAreasSize;
            // NumRes counts every service and hardware resource, including types the switches
            // ignore, while VariableAreasSize only sums fixed block sizes of known types.
            byte  NumRes             = pCalculateFixedAreaSize(servicesInfo, out VariableAreasSize);
            // Variable data follows the header and all fixed blocks; with one mail service and one
            // modem, 20 + 10 + 6 gives 36. Fixed-table offsets add this value, while
            // reference-table positions stay relative to the variable table.
            short VarDataOffset      = (short)(VariableAreasSize + RESOURCE_AREA_HEADER_SIZE);

            // Users go after every resource, so their names follow all resource variable data and
            // their reference positions use the table size reached by then.
            pTranslateAreas (VarDataOffset, servicesInfo, oFixedSizeTable, oVarLengthTable, referenceTable);
            pTranslateUsers (servicesInfo, oVarLengthTable, referenceTable);

            // Read before ParifyLength, so the header records the data length without whatever
            // ParifyLength appends.
            short VarDataSize = (short)oVarLengthTable.Size;
            oVarLengthTable.ParifyLength();

            // Must run after both translate passes, because it stores the final
            // displayable-parameter count.
            pCompleteReferenceTable(referenceTable);

            pCalculateHeader (oHeader, VarDataOffset, NumRes, VarDataSize);

            return resourcesArea;
        }

        private void pCompleteReferenceTable(DBTable referenceTable)
        {
            // Inserted at index 0 so the count heads the table even though it is only known after
            // every reference was added; the zero fills out the two-byte entry.
            referenceTable.Insert("Header", 0, new byte[] {
                                                           m_numDisplayableParameter,
                                                           0
                                                         });
        }

        private void pTranslateUsers (ServicesInfo servicesInfo, DBTable resourcesVariableArea, DBTable referenceTable)
        {
            // Names are gathered here and appended as one Users entry, so each reference position
            // adds the bytes gathered so far to the variable table's size; if each name takes 15
            // bytes, the third contact sits at Size + 30.
            DBTable.ByteArray userData = new DBTable.ByteArray();
            // Runs across all groups, so entry names stay unique ("User 0", "User 1", ...) even
            // when contacts come from different groups.
            int i = 0;

            /**
             * Translate the users.
             * For each user write the name (no unicode).
             * 
             * */
            if (servicesInfo.AddressBook != null)
            {
                foreach (IGroup group in servicesInfo.AddressBook.Groups)
                {
                    foreach (IContact contact in group.Contacts)
                    {
                        // Each user reference points at where its name will land in the variable
                        // table and declares 16 bytes, matching the 15-character name written below
                        // plus one more byte.
                        referenceTable.AddBytes("User " + i++, m_helper.TranslateReference((short)(resourcesVariableArea.Size + userData.Count), 16, eParameterType.String, ref m_numDisplayableParameter));
                        userData.AddRange(m_helper.TranslateString (contact.Name, 15));
                    }
                }
            }

            // Added even without an address book, in which case the entry is empty.
            resourcesVariableArea.AddBytes("Users", userData);
        }

        private void pCalculateHeader (DBTable oHeader, short VarDataOffset, byte numRes, short VarDataSize)
        {
            // Field order and widths must add up to RESOURCE_AREA_HEADER_SIZE: two single bytes
            // then two numbers.
            oHeader.Add("Version", (byte)1);
            oHeader.Add("NumRes",  numRes);     
            oHeader.AddNumber ("VarDataOffset", VarDataOffset);
            oHeader.AddNumber ("VarDataSize", VarDataSize);
        }

        private void pTranslateAreas(
            short        VarDataOffset,             
            ServicesInfo servicesInfo,
            DBTable      oFixedTable,
            DBTable      oVarTable,
            DBTable      referenceTable)
        {
            /* Translate all the services */
            foreach (IService service in servicesInfo.Services)
            {
                // This switch must cover the same types as pCalculateFixedAreaSize; a type written
                // here but not summed there would push fixed blocks past the computed
                // VarDataOffset.
                switch (service.Type)
                {
                    case eServiceType.Email:
                        pTranslateMailArea(
                            (IMailService)service,
                            MAIL_FIXEDAREA_SIZE,
                            VarDataOffset,             
                            servicesInfo,
                            oFixedTable, 
                            oVarTable,
                            referenceTable);
                        break;
                    case eServiceType.Fax:
                        pTranslateFaxArea(
                            (IFaxService)service,
                            FAX_FIXEDAREA_SIZE,
                            VarDataOffset,             
                            servicesInfo,
                            oFixedTable,
                            oVarTable,
                            referenceTable);
                        break;                                      

                    case eServiceType.Printer:
                        pTranslatePrinterArea(
                            (IPrinterService)service,
                            PRINTER_FIXEDAREA_SIZE,
                            VarDataOffset,             
                            servicesInfo,
                            oFixedTable, 
                            oVarTable,
                            referenceTable);
                        break;

                    case eServiceType.Sms:
                        pTranslateSmsArea(
                            (ISMSService)service,    
                            SMS_FIXEDAREA_SIZE,     
                            VarDataOffset,             
                            servicesInfo,
                            oFixedTable, 
                            oVarTable,
                            referenceTable);
                        break;

                    // The web block also needs the email service, looked up by type in Services,
                    // because its passwords section ends with the mail ISP credentials.
                    case  eServiceType.Web:
                        pTranslateWebArea(
                            (IWebService) service,
                            (IMailService) servicesInfo.Services[eServiceType.Email],
                            WEB_FIXEDAREA_SIZE,
                            VarDataOffset,
                            servicesInfo,
                            oFixedTable,
                            oVarTable,
                            referenceTable);
                        break;
                }
            }

            /* Translate all the hardware resources */
            foreach (IHWResource hwResource in servicesInfo.Resources)
            {
                // Hardware blocks follow every service block in both the fixed and variable
                // tables.
                switch (hwResource.Type )
                {
                    case eResourceType.Modem:
                        pTranslateModemArea(
                            (IModemResource) hwResource,
                            MODEM_FIXEDAREA_SIZE,     
                            VarDataOffset,             
                            servicesInfo,
                            oFixedTable,
                            oVarTable,
                            referenceTable);

                        break;

                    case eResourceType.RS232:
                        pTranslateRS232Area(
                            (IRS232Resource) hwResource,
                            RS232_FIXEDAREA_SIZE,
                            VarDataOffset,             
                            servicesInfo,
                            oFixedTable,
                            oVarTable,
                            referenceTable);
                        break;
                }
            }
        }

        /// <summary>
        /// Walks services and hardware resources like pTranslateAreas, adding each known type's
        /// fixed size to size and counting every entry in the returned byte.
        /// </summary>
        private byte pCalculateFixedAreaSize(ServicesInfo servicesInfo, out short size)
        {
            byte resources = 0;

            size = 0;

            foreach (IService service in servicesInfo.Services)
            {
                // Incremented before the switch, so services of an unlisted type still count
                // toward NumRes while adding no size.
                resources++;

                switch (service.Type)
                {
                    case eServiceType.Email:
                        size += MAIL_FIXEDAREA_SIZE;
                        break;
                    case eServiceType.Fax:
                        size += FAX_FIXEDAREA_SIZE;
                        break;
                    case eServiceType.Printer:
                        size += PRINTER_FIXEDAREA_SIZE;
                        break;
                    case eServiceType.Sms:
                        size += SMS_FIXEDAREA_SIZE;
                        break;
                    case eServiceType.Web:
                        size += WEB_FIXEDAREA_SIZE;
                        break;
                }
            }

            foreach (IHWResource hwResource in servicesInfo.Resources)
            {
                resources++;

                switch (hwResource.Type)
                {
                    case eResourceType.Modem:
                        // This adds 10 per modem, matching the 10 fixed-area bytes that
                        // pTranslateModemArea writes (ID, size byte and four offsets).
                        size += MODEM_FIXEDAREA_SIZE;
                        break;

                    case eResourceType.RS232:
                        size += RS232_FIXEDAREA_SIZE;
                        break;
                }
            }

            return resources;
        }

        private void pTranslateModemArea(
            IModemResource oModemResource,
            byte           dim,        
            short          initOffset,             
            ServicesInfo   servicesInfo,
            DBTable        oFixedTable,
            DBTable        oVarTable,
            DBTable        referenceTable)
        {
            // Fixed entries are the ID, the size, then four offsets, each taken as initOffset plus
            // the variable table size just before its bytes are appended.
            oFixedTable.AddBytes("Modem - ID",           BaseConverter.HexToByte(oModemResource.Id));
            oFixedTable.Add("Modem - Size",              dim);

            /* Write the Modem informations in the VAR AREA and keep the address at FIXED AREA level */
            oFixedTable.AddNumber("Modem - Offset to Modem Configuration", (short)(initOffset + oVarTable.Size));

            // Packs Dial from bit 6, BoudRate into bits 3-5, AutoBaud into bit 2 and ModemType
            // into the low bits; Dial 1, BoudRate 5, AutoBaud 1, ModemType 2 give 64 + 40 + 4 + 2
            // = 110. Values wider than their slot spill into the next field.
            oVarTable.Add       ("Modem - Config_A",        (byte) ((oModemResource.Dial.GetValue<byte>() << 6) | (oModemResource.BoudRate.GetValue<byte>() << 3) | (oModemResource.AutoBaud.GetValue<byte>() << 2) | (oModemResource.ModemType.GetValue<byte>())));
            // RingNumbers from bit 3 up and NumberOfRetries in bits 0-2; 2 rings and 3 retries
            // give 16 + 3 = 19.
            oVarTable.Add       ("Modem - Config_B",        (byte) ((oModemResource.RingNumbers.GetValue<byte>() << 3) | (oModemResource.NumberOfRetries.GetValue<byte>())));
            // Config_A and Config_B are two single bytes, so this offset lies two past the
            // configuration offset.
            oFixedTable.AddNumber("Modem - Offset to InitString", (short)(initOffset + oVarTable.Size));
            oVarTable.AddBytes  ("Modem - InitString",      m_helper.TranslateString(oModemResource.InitString.Value.ToString(), oModemResource.InitString.Type.Length));
            // The PIN reference uses the relative position without initOffset and declares the
            // string's length plus one.
            oFixedTable.AddNumber("Modem - PIN",            (short)(initOffset + oVarTable.Size));
            referenceTable.AddBytes("Modem - PIN",          m_helper.TranslateReference((short)oVarTable.Size, oModemResource.CardPin.Type.Length + 1, eParameterType.String, ref m_numDisplayableParameter));
            oVarTable.AddBytes  ("Modem - PIN",             m_helper.TranslateString(oModemResource.CardPin.Value.ToString(), oModemResource.CardPin.Type.Length)); 
            oFixedTable.AddNumber("Modem - PUK",            (short)(initOffset + oVarTable.Size));
            // PUK space is an empty string translated to length 8, so only its offset and its
            // bytes are reserved.
            oVarTable.AddBytes  ("Modem - PUK",             m_helper.TranslateString("", 8));         
        }

        private void pTranslateRS232Area(
            IRS232Resource oRS232Resource,
            byte           dim,        
            short          initOffset,             
            ServicesInfo   servicesInfo,
            DBTable        oFixedTable,
            DBTable        oVarTable,
            DBTable        referenceTable)
        {
            oFixedTable.AddBytes("RS232 - ID",           BaseConverter.HexToByte(oRS232Resource.Id));
            oFixedTable.Add("RS232 - Size",              dim);
            // One offset covers two variable bytes: the baud byte and the packed port
            // configuration.
            oFixedTable.AddNumber("RS232 - Offset to RS232 Desc",  (short)(initOffset + oVarTable.Size));

            oVarTable.Add("RS232 - Print_Baud",          oRS232Resource.BaudRate.GetValue<byte>());
            // FlowControl from bit 5, StopBits in bits 3-4, DataBits in bit 2, Parity in bits 0-1;
            // values 1, 1, 1, 2 give 32 + 8 + 4 + 2 = 46.
            oVarTable.Add("RS232 - Port_Cfg",            (byte) ((oRS232Resource.FlowControl.GetValue<byte>() << 5) | (oRS232Resource.StopBits.GetValue<byte>() << 3) | (oRS232Resource.DataBits.GetValue<byte>() << 2) | (oRS232Resource.Parity.GetValue<byte>())));
        }

        private void pTranslatePrinterArea(
            IPrinterService oPrinterService,
            byte            dim,        
            short           initOffset,             
            ServicesInfo    servicesInfo,
            DBTable         oFixedTable,
            DBTable         oVarTable,
            DBTable         referenceTable)
        {
            oFixedTable.AddBytes("Printer - ID",         BaseConverter.HexToByte (oPrinterService.Id));
            oFixedTable.Add("Printer - Size",            dim);
            oFixedTable.AddNumber("Printer - Offset to Printer Desc", (short)(initOffset + oVarTable.Size));

            byte baudRate      = oPrinterService.BaudRate.GetValue<byte>();

            // Bit 7 is always set and the rest is packed as for RS232; flow 0, stop 1, data 1,
            // parity 0 give 128 + 8 + 4 = 140 (0x8C).
            byte confiurationCfg = (byte)((1 << 7)                 | (oPrinterService.FlowControl.GetValue<byte>() << 5) | 
                                          (oPrinterService.StopBits.GetValue<byte>() << 3) |
                                          (oPrinterService.DataBit.GetValue<byte>()   << 2) |
                                          (oPrinterService.Parity.GetValue<byte>()));

            // Baud fills the high byte and the configuration byte the low one; baud 3 with 0x8C
            // gives 0x038C. The explicit cast keeps the low 16 bits when baud is 128 or more.
            short outputCfg      = (short)((baudRate << 8) | confiurationCfg);

            oVarTable.AddNumber("Printer - Configuration", outputCfg);

            // Columns take the high byte; the low byte stays zero.
            short rowsAndColumns = (short)(oPrinterService.NumberOfColums.GetValue<byte>() << 8); 

            oVarTable.AddNumber("Printer - Columns&Rows", rowsAndColumns);  
        }

        private void pTranslateFaxArea(
            IFaxService  oFaxService,
            byte         dim,        
            short        initOffset,             
            ServicesInfo servicesInfo,
            DBTable      oFixedTable,
            DBTable      oVarTable,
            DBTable      referenceTable)
        {
            oFixedTable.AddBytes("Fax - ID",    BaseConverter.HexToByte (oFaxService.Id));
            oFixedTable.Add("Fax - Size",       dim);
            // GetRetryData turns retry interval and count into the single byte written here.
            oFixedTable.Add("Fax - Retry Parameter", m_helper.GetRetryData (oFaxService.RetryInterval, oFaxService.NumberOfRetries));
            oFixedTable.Add("Fax - Unused",     (byte)0);
            // Cast to byte, so a contact count above 255 keeps only its low eight bits.
            oFixedTable.Add("Fax - Number of phone nr",  (byte)servicesInfo.GetNumberOfContacts(oFaxService.Type));
            // One more than the location's declared length, the same length given to the location
            // reference.
            oFixedTable.Add("Fax - Size of location string", (byte)(oFaxService.Location.Type.Length + 1));

            oFixedTable.AddNumber("Fax - Offset to Location", (short)(initOffset + oVarTable.Size));
            referenceTable.AddBytes("Fax - Loaction",         m_helper.TranslateReference((short)oVarTable.Size, oFaxService.Location.Type.Length + 1, eParameterType.String, ref m_numDisplayableParameter));
            // The reference above was taken at the current variable size, so this string must be
            // the next thing appended.
            oVarTable.AddBytes("Fax - Location String",       m_helper.TranslateLocationString(oFaxService.Type));

            oFixedTable.AddNumber("Fax - Offset to PhoneBook", (short)(initOffset + oVarTable.Size));
            // The current variable size is passed so the helper can record references for the
            // address book entries relative to the variable table.
            oVarTable.AddBytes ("Fax - AddressBook",          m_helper.TranslateAddressBook(oFaxService.Type, false, (short)oVarTable.Size, referenceTable, PHONE_NUMBER_DESCRIPTOR_SIZE, ref m_numDisplayableParameter));
        }

        private void pTranslateMailArea(
            IMailService  oMailService,
            byte          dim,        
            short         initOffset,             
            ServicesInfo  servicesInfo,
            DBTable       oFixedTable,
            DBTable       oVarTable,
            DBTable       referenceTable)
        {
            // TranslateMailAddressBook fills both arrays in one pass, but they are stored as two
            // consecutive variable entries, each with its own fixed offset.
            DBTable.ByteArray oPhoneNumberVAR    = new DBTable.ByteArray();
            DBTable.ByteArray oSMTPServerVAR     = new DBTable.ByteArray();

            oFixedTable.AddBytes("Mail - ID",    BaseConverter.HexToByte (oMailService.Id));
            oFixedTable.Add("Mail - Size",       dim);

            byte connectionType                  = oMailService.ConnectionType.GetValue<byte>();

            oFixedTable.Add("Mail - ConnectionType", connectionType);

            oFixedTable.Add("Mail - Retry Parameter", m_helper.GetRetryData (oMailService.RetryInterval, oMailService.NumberOfRetries));

            oFixedTable.AddNumber("Mail - Offset To Location", (short)(initOffset + oVarTable.Size));
            referenceTable.AddBytes("Mail - Location",         m_helper.TranslateReference((short)oVarTable.Size, oMailService.Location.Type.Length + 1, eParameterType.String, ref m_numDisplayableParameter));
            oVarTable.AddBytes("Mail - Location String",       m_helper.TranslateLocationString(oMailService.Type));

            oFixedTable.AddNumber("Mail - Offset To DeliveryFailure Ad.", (short)(initOffset + oVarTable.Size));
            // Kept so the delivery-failure reference can be added last, after the address book
            // references.
            short deliveryFailureStringPos = (short)oVarTable.Size;
            oVarTable.AddBytes("Mail - DeliveryAddr",          m_helper.TranslateString(oMailService.DeliveryFailureAddress.Value.ToString(), oMailService.DeliveryFailureAddress.Type.Length));

            oFixedTable.Add("Mail - Number of Contacts",       (byte)servicesInfo.GetNumberOfContacts(oMailService.Type));
            oFixedTable.Add("Mail - Number of ISP",            (byte)oMailService.ISPAccesParameter.NestedParameters.Count);
            oFixedTable.Add("Mail - Number of D.F. Addresses", (byte)1);
            oFixedTable.Add("Mail - Unused",                   (byte)0);
            // The same ISP parameter count is written both as the number of ISPs and as the number
            // of SMTP servers.
            oFixedTable.Add("Mail - Number of SMTP servers",   (byte)oMailService.ISPAccesParameter.NestedParameters.Count);
            oFixedTable.Add("Mail - Size of location string",  (byte)(oMailService.Location.Type.Length + 1));

            oFixedTable.AddNumber("Mail - Offset To PhoneBook",           (short)(initOffset + oVarTable.Size));
            // Receives the variable size at which the phone numbers will start, and adds its
            // references and displayable count.
            m_helper.TranslateMailAddressBook (oMailService.ISPAccesParameter, oPhoneNumberVAR, oSMTPServerVAR, (short)oVarTable.Size, referenceTable, PHONE_NUMBER_DESCRIPTOR_SIZE, ref m_numDisplayableParameter);
            oVarTable.AddBytes ("Mail - Phone Numbers",               oPhoneNumberVAR);

            // Read after the phone numbers are appended, so the SMTP block starts right after
            // them.
            oFixedTable.AddNumber("Mail - Offset To SMTP addresses", (short)(initOffset + oVarTable.Size));
            oVarTable.AddBytes("Mail - SMTP Addresses",              oSMTPServerVAR);

            oFixedTable.AddNumber("Mail - Offset To e-mail addresses",  (short)(initOffset + oVarTable.Size));
            oVarTable.AddBytes("Mail - AddressBook",                    m_helper.TranslateAddressBook(oMailService.Type, false, (short)oVarTable.Size, referenceTable, PHONE_NUMBER_DESCRIPTOR_SIZE, ref m_numDisplayableParameter));

            // The delivery address reference comes after the address book references in the
            // reference table, though its string precedes them in variable data.
            referenceTable.AddBytes("Mail - DeliveryAddr", m_helper.TranslateReference(deliveryFailureStringPos, oMailService.DeliveryFailureAddress.Type.Length + 1, eParameterType.String, ref m_numDisplayableParameter));
        }

        private void pTranslateSmsArea(
            ISMSService  oSmsService,
            byte         dim,        
            short        initOffset,             
            ServicesInfo servicesInfo,
            DBTable      oFixedTable,
            DBTable      oVarTable,
            DBTable      referenceTable)
        {
            oFixedTable.AddBytes("Sms - ID",                 BaseConverter.HexToByte (oSmsService.Id));
            oFixedTable.Add("Sms - Size",                    dim);
            // Always marks a service center as present, and this method always writes one at the
            // end of its variable data.
            oFixedTable.Add("Sms - Service Center Present",  (byte)1);  
            oFixedTable.Add("Sms - Retry Parameter",         m_helper.GetRetryData (oSmsService.RetryInterval, oSmsService.NumberOfRetries));
            oFixedTable.Add("Sms - Number of phone nr",      (byte)servicesInfo.GetNumberOfContacts(oSmsService.Type));
            oFixedTable.Add("Sms - Size of location string", (byte)(oSmsService.Location.Type.Length + 1));

            oFixedTable.AddNumber("Sms - Offset to Resource String", (short)(initOffset + oVarTable.Size));
            referenceTable.AddBytes("Sms - Loaction",                m_helper.TranslateReference((short)oVarTable.Size, oSmsService.Location.Type.Length + 1, eParameterType.String, ref m_numDisplayableParameter));
            oVarTable.AddBytes("Sms - Location String",              m_helper.TranslateLocationString(oSmsService.Type));
            referenceTable.AddBytes("Sms - Service center",          m_helper.TranslateReference((short)(-initOffset), 16, eParameterType.String, ref m_numDisplayableParameter));

            oFixedTable.AddNumber("Sms - Offset to PhoneBook",       (short)(initOffset + oVarTable.Size));
            oVarTable.AddBytes("Sms - AddressBook",                  m_helper.TranslateAddressBook(oSmsService.Type, true, (short)oVarTable.Size, referenceTable, PHONE_NUMBER_DESCRIPTOR_SIZE, ref m_numDisplayableParameter));
            // Taken before the service-center descriptor is appended, so it points 4 bytes into
            // that descriptor and declares 16 bytes.
            referenceTable.AddBytes("Phone Number - SMS Service center",     m_helper.TranslateReference((short)(oVarTable.Size + 4), 16, eParameterType.String, ref m_numDisplayableParameter));

            // Written as a phone-number descriptor of PHONE_NUMBER_DESCRIPTOR_SIZE bytes with the
            // fixed arguments 0, 255 and the label shown.
            oVarTable.AddBytes("Sms - Service center",               m_helper.TranslatePhoneNumber (0, 255,  "Serv.Center", oSmsService.ServiceCenter.Value.ToString(), PHONE_NUMBER_DESCRIPTOR_SIZE));
            // Four zero bytes close the SMS variable data and move the next resource's data along
            // by 4.
            oVarTable.AddBytes("Sms - FAKE BYTES",                   new byte[]{0,0,0,0});
        }

        private void pTranslateWebArea(
            IWebService    oWebService,
            IMailService   oMailService,
            byte           dim,        
            short          initOffset,             
            ServicesInfo   servicesInfo,
            DBTable        oFixedTable,
            DBTable        oVarTable,
            DBTable        referenceTable)
        {

            oFixedTable.AddBytes("Web - ID",              BaseConverter.HexToByte (oWebService.Id));
            oFixedTable.Add("Web - Size",                 dim);
            // Counts only the web authentication couples; the mail credentials appended after them
            // are not included.
            oFixedTable.Add("Web - Num Pwd.",             (byte)oWebService.AutenticationCouples.NestedParameters.Count);
            oFixedTable.Add("Web - WebCfg",               (byte)0);

            oFixedTable.AddNumber("Web - Offset to PPP-IP addresses", (short)(initOffset + oVarTable.Size));
            // Declared as a four-byte IP parameter at the position where ValueToRaw's bytes are
            // appended next.
            referenceTable.AddBytes("Web - PPP-IP", m_helper.TranslateReference((short)oVarTable.Size, 4, eParameterType.IP, ref m_numDisplayableParameter));
            oVarTable.AddBytes("Web - PPP-IP", Converter.ValueToRaw(oWebService.IPAddress, false));

            // This single offset covers both the web passwords and the mail passwords that follow
            // them.
            oFixedTable.AddNumber("Web - Offser to Passwords", (short)(initOffset + oVarTable.Size));
            oVarTable.AddBytes("Web - Passwords", m_helper.TranslateWebAutenticationCouples(oWebService.AutenticationCouples, (short)oVarTable.Size, referenceTable, ref m_numDisplayableParameter));
            // Given the variable size after the web passwords, so the mail credential references
            // point past them.
            oVarTable.AddBytes("Web - MailPasswords", m_helper.TranslateMailAutenticationCouples(oMailService.ISPAccesParameter, (short)oVarTable.Size, referenceTable, ref m_numDisplayableParameter));
        }
    }
}
