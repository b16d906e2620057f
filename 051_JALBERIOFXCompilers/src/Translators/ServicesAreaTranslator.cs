/*
 * Turns an application's notification settings into binary firmware areas. Translate builds an SMS
 * area, split into fixed and variable sub-areas, but only when the address book holds phone
 * numbers. TranslateEventsNotifications builds one action table per service for every enabled
 * event state. ServicesInfo collects the address book, events, trend event, notification tags and
 * services from the application and its first device application. ResourcesAndServicesHelper is
 * recreated on each public call and encodes retry data, location strings and address-book bytes.
 * Record builders write each treatment's ExportedMessage, which the string steps read back, so
 * record building must come before string building.
 */
namespace JALBERIO.FX.Compilers.Translators
{
    using JALBERIO.Common.AddressBook;
    using JALBERIO.Common.Application;
    using JALBERIO.Common.Application.Compiler;
    using JALBERIO.Common.Events;
    using JALBERIO.Common.Resources;
    using JALBERIO.Common.Services;
    using JALBERIO.FX.Common.Database;
    using JALBERIO.Utilities.Converters;
    using JALBERIO.Utilities.DesignByContract;
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Xml.Serialization;

    /// <summary>
    /// This class Holds The Logic for Services Area Translation
    /// </summary>
    public class ServicesAreaTranslator : AreaTranslator
    {
        #region Private Constant Members

        //event definition 
        //* can redefined server side : allow to allocate new event.
        //* can redifined client side : allow to change event below 128 and used variable
        //   |        |                        |           | 
        //   |        |                        |    or               one event
        //   |        |                        |           |  
        //   |------------event header--------|--------------               ---...
        //   | indent | eventName  | offsetToString     |                     some number of event states
        //   |        |            | in String  |               
        //   |------------------------------------------|
        //   |        |            |       |            |     
        //   +_indent | eventName  |numStates         event  
        //   |        |            |       |            |
        private const int DIM_SMS_EVENT_DESCRIPTION = 6;
        /// <summary>
        /// A destination byte at or above this value names a group (the group index plus 128).
        /// Lower values are positions of contacts inside the first address-book group.
        /// </summary>
        private const byte GROUP_START_INDEX = 128;
        protected const int DIM_EVENT_HEADER = 2;  /* bytes: offset to String area*/
        protected const int DIM_OFFSET_TO_STRING_AREA = 2;
        private const int DIM_WEB_EVENT_DESCRIPTION = 4;
        private const int DIM_MIL_EVENT_DESCRIPTION = 6;
        private const int DIM_PRINT_EVENT_DESCRIPTION = 4;
        private const int DIM_FAX_EVENT_DESCRIPTION = 6;

        /// <summary>
        /// Area index passed to TranslateAddressBook when the SMS phone numbers are encoded into
        /// the variable area.
        /// </summary>
        private const int SMS_AREA_IDX = 36;
        private const int FAX_AREA_IDX = 37;
        private const int WEB_AREA_IDX = 31;
        private const int MAIL_AREA_IDX = 38;
        private const int PRINT_AREA_IDX = 39;
        /// <summary>
        /// Identifier shared by the SMS area and both of its sub-areas, fixed data and variable
        /// data.
        /// </summary>
        private const int FX06_SMS_AREA_ID = 69;

        //sms variable location definition
        // there are N_SMS_OUT fix location
        // List of xByte variable field of those locations
        // limit number of destination = N_SMS_OUT

        //sms fix Programming definition
        //                         Number of areas
        //                         Unused
        //       =>------------------Sms string area<-----------------------
        //     Sms Header                                       first string in Sms String area
        //  ---------------           1                      ------------------------
        //    |------------|                                   * first string
        //       =>--------------------incoming event area<-----------------------
        //    Event header (2)                           area   1  Sms Incoming event
        //    --------------       indent    offset.....
        //    |---------                  (first element xByte, direction of communication)
        //    Event State 1                                 |            |                 
        //           ---           -         -            event header---|--------------      ...
        //             ------   sms event                  | indent?    |           |             
        //  -------------------------------------           -------------------------
        //  ------->|           |
        //          |           |
        // |-------------------------------| *
        //             out event area
        //            -----------

        private const string SMS_DESCRIPTION = "Sms Area";
        /// <summary>
        /// Matches the two bytes pBuildHeader writes: the section count and a zero byte. The
        /// descriptor offset calculation starts after them.
        /// </summary>
        private const int DIM_SMS_HEADER = 2; /* num of constant byte */
        private const int DIM_RESOURCE_SECTION = 8; /* 8 bytes per destination */
        private const int DIM_OFFSET_TO_RESOURCE_STRING = 2;
        private const int DIM_OFFSET_TO_PHONE_BOOK = 2;
        /// <summary>
        /// Each string counts its length plus this one byte when running offsets into a string area
        /// are advanced.
        /// </summary>
        private const int DIM_STRING_TERMINATOR = 1;
        private const int DIM_SMS_OUT_EVENT_HEADER = 2;  /* number of event in area, 2 bytes */
        /// <summary>
        /// Each outgoing SMS record holds, in order: event index, state value, destination index, a
        /// byte left at zero, and a two-byte offset into the SMS string section.
        /// </summary>
        private const int DIM_SMS_OUT_EVENT_DESCRIPTION = 6; /* 6 byte per desciption */
        /// <summary>
        /// One descriptor of this size exists per valid section, so section data begins after the
        /// header plus all descriptors.
        /// </summary>
        private const int DIM_SMS_SECTION_DESCRIPTION = 4;
        private const int DIM_SMS_SECTION_OFFSET = 2;
        private const int DIM_PHONE_NUMBER_DESCRIPTOR = 36; //resource description
        private const int DIM_TELEPHONE_NUMBER = 16; //3.0
        private const int DIM_CONTACT_NAME = 16; //3.0

        private const byte PASSWORD_ID_RELATED = 0xFF;
        private const byte IN_FLAGS = 0;
        private const byte OUT_FLAGS = 0;

        // index of sections in Sms database
        private const byte SMS_STRING_AREA_SECTION = 0;
        /// <summary>
        /// These values go into SpecialTableId on the fixed SMS section tables. The header and
        /// descriptor tables get 0xFF instead.
        /// </summary>
        private const byte SMS_INCOMING_EVENT_AREA_SECTION = 1;
        private const byte SMS_OUTGOING_EVENT_AREA_SECTION = 2;
        private const byte SMS_IN_OUT_RESOURCE_SECTION = 3;

        private const int FIRST_INDEX = 0;
        #endregion

        #region Private Members

        //String Table Used for Compilation Updates
        private DBStringTable m_StringTable;

        //A helper Class
        private ResourcesAndServicesHelper m_helper;

        #endregion

        #region Constructors

        /// <summary>
        /// Creates a new instance of type ServiceAreasTranslator.
        /// </summary>
        /// <param name="db">A Database to set program data to</param>
        public ServicesAreaTranslator(FX.Common.Database.FwDatabase db)
            : base(db)
        {
            // Created once per translator and not cleared by any method here. Strings from
            // repeated TranslateEventsNotifications calls on one instance therefore pile up in the
            // same table, and their offsets keep growing.
            m_StringTable = new DBStringTable();
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// Translates the Events Into Data Base Format
        /// </summary>
        /// <param name="source">enumeration of all events</param>
        public override DBArea Translate(object source)
        {
            IApplication app = source as IApplication;
            // Any source that is not an IApplication fails this contract check before any
            // translation starts.
            Check.Assert(app != null, "The source must be an IApplication");
            ServicesInfo servicesInfo = new ServicesInfo(app);
            // Kept in a field because pBuildInOutResSection and pBuildSmsVariableInfo read the
            // helper directly instead of taking it as a parameter. Each call replaces it.
            m_helper = new ResourcesAndServicesHelper(servicesInfo);
            DBExtendedArea retVal = null;

            // With no address book, or none of its phone numbers, no SMS data is built and null is
            // returned. Callers must handle a null area.
            if (servicesInfo.AddressBook != null && servicesInfo.AddressBook.NumberOfPhoneNumbers > 0)
            {

                //Sms area
                //Sms area is in 2 more areas. one for the fix data and one for the variable ones

                retVal = new DBExtendedArea(FX06_SMS_AREA_ID, eDBArea.SmsArea);

                //FixData 
                DBExtendedArea SmsFixedArea = new DBExtendedArea(FX06_SMS_AREA_ID,
                                                                eDBArea.SmsFixedDataArea);
                retVal.AddArea(SmsFixedArea);

                //VariableData 
                DBExtendedArea SmsVariableArea = new DBExtendedArea(FX06_SMS_AREA_ID,
                                                                    eDBArea.SmsVariableDataArea);
                retVal.AddArea(SmsVariableArea);

                // Fills the header, descriptor, resource, outgoing-event and string tables.
                // pTranslateVariableSmsArea then adds the location string and phone numbers.
                pTranslateFixedSmsArea(SmsFixedArea, servicesInfo);
                pTranslateVariableSmsArea(SmsVariableArea, servicesInfo);
            }

            return retVal;
        }

        /// <summary>
        /// Translates the Events Notifications And Build an area that holds them.
        /// </summary>
        /// <param name="app">The Application For Which Event Notifications are Made.</param>
        public DBArea TranslateEventsNotifications(IApplication app)
        {
            ServicesInfo servicesInfo = new ServicesInfo(app);
            // Unlike Translate, this path has no address-book guard. GetDestinationIndex
            // dereferences the address book for every service treatment, so a null book with such
            // treatments throws.
            m_helper = new ResourcesAndServicesHelper(servicesInfo);

            //Now Hold all Information Related to Event Notification:
            //1. Actions For Event States
            //2. Description for the Notification Areas. (the Strings that comes with it)
            DBArea EventActions = new DBArea(eDBArea.WebArea);
            // Fills five tables inside this area and adds their strings to m_StringTable. Callers
            // fetch that table separately through GetStringTable.
            pTranslateEventArea(EventActions, servicesInfo);
            return EventActions;
        }

        /// <summary>
        /// Access the string table used during the translation.
        /// </summary>
        /// <returns>IDBTable containing the string and offsets for each string</returns>
        public IDBTable GetStringTable()
        {
            // Returns the field itself, not a copy, so the caller also sees strings added by later
            // translations.
            return this.m_StringTable;
        }

        #endregion

        #region Private Methods

        private void pTranslateVariableSmsArea(DBExtendedArea servicesVariableArea, ServicesInfo servicesInfo)
        {
            DBTable oRetAddressBook = (DBTable)DatabaseFactory.CreateTable(eDBTable.SmsVariableInfoTable);
            pBuildSmsVariableInfo(oRetAddressBook, servicesInfo);
            servicesVariableArea.AddTable(oRetAddressBook);
        }

        /// <summary>
        /// Builds the fixed SMS data. The resource and outgoing-event sections always count as
        /// valid; the string section counts only when it holds bytes. Tables are added in a fixed
        /// sequence. The descriptor table is compiled last, once the count is final and every
        /// section is in the area.
        /// </summary>
        private void pTranslateFixedSmsArea(DBExtendedArea servicesFixedArea, ServicesInfo servicesInfo)
        {
            //build header for sms string/incoming/outgoing resource
            byte numberOfValidAreas = 0;

            //Define Tables To Use

            DBTable oHeaderTable = (DBTable)DatabaseFactory.CreateTable(eDBTable.SectionIndexTable);
            DBTable oDescriptorTable = (DBTable)DatabaseFactory.CreateTable(eDBTable.SectionDescriptorTable);
            DBTable oInOutResSection = (DBTable)DatabaseFactory.CreateTable(eDBTable.SmsInOutResourceTable);
            DBTable oOutgoingEvent = (DBTable)DatabaseFactory.CreateTable(eDBTable.SmsOutgoingEventTable);
            DBTable oIncomingEvent = (DBTable)DatabaseFactory.CreateTable(eDBTable.SmsIncomingEventTable);
            DBTable oSmsStringSection = (DBTable)DatabaseFactory.CreateTable(eDBTable.SmsStringTable);

            oInOutResSection.SpecialTableId = SMS_IN_OUT_RESOURCE_SECTION;
            pBuildInOutResSection(oInOutResSection, servicesInfo);
            numberOfValidAreas++;

            oOutgoingEvent.SpecialTableId = SMS_OUTGOING_EVENT_AREA_SECTION;
            // Must run before pBuildSmsStringSection, because it stores each SMS treatment's
            // ExportedMessage, which the string section then writes. Its string offsets assume the
            // strings appear in this same traversal order.
            pBuildOutgoingEventSection(oOutgoingEvent, servicesInfo);
            numberOfValidAreas++;

            oSmsStringSection.SpecialTableId = SMS_STRING_AREA_SECTION;
            pBuildSmsStringSection(oSmsStringSection, servicesInfo);

            // An application with no SMS treatments leaves the string section empty. The section
            // is then neither counted nor added, so the header reports two sections instead of
            // three.
            if (oSmsStringSection.Size > 0)
            {
                numberOfValidAreas++;
            }

            // The header and descriptor tables carry 0xFF rather than a section index from the
            // constants above.
            oHeaderTable.SpecialTableId = 0xFF;

            //Header
            pBuildHeader(oHeaderTable, servicesInfo, numberOfValidAreas);

            //Add Tables to Area Holder (Important For the Sequence!)
            servicesFixedArea.AddTable(oHeaderTable);
            // The descriptor table goes in empty, right after the header. It is filled at the end,
            // after every section table has been added.
            servicesFixedArea.AddTable(oDescriptorTable);
            servicesFixedArea.AddTable(oInOutResSection);
            servicesFixedArea.AddTable(oOutgoingEvent);
            if (oSmsStringSection.Size > 0) servicesFixedArea.AddTable(oSmsStringSection);

            oDescriptorTable.SpecialTableId = 0xFF;
            // Start of section data is the header bytes plus four descriptor bytes per valid
            // section. For example, 2 + 4 × 3 = 14 with a string section, and 2 + 4 × 2 = 10
            // without one.
            int offsetAfterDescriptors = DIM_SMS_HEADER + DIM_SMS_SECTION_DESCRIPTION * numberOfValidAreas;

            //Build Descriptor Table to Area Tables
            pCompileDescriptorsTable(oDescriptorTable, servicesFixedArea, numberOfValidAreas, offsetAfterDescriptors);
        }

        /// <summary>
        /// Writes two bytes, the section count and a zero filler. servicesInfo is not read.
        /// </summary>
        private void pBuildHeader(DBTable oHeaderTable, ServicesInfo servicesInfo, byte NumberOfAreas)
        {
            oHeaderTable.Add("Number Of Areas", NumberOfAreas);
            oHeaderTable.Add("UnUsed", (byte)0);
        }

        /// <summary>
        /// Writes every SMS ExportedMessage in the order pBuildOutgoingEventSection assigned
        /// offsets: logic events and their states first, then trend states. States without an SMS
        /// treatment are skipped in both methods, which keeps the two aligned.
        /// </summary>
        private void pBuildSmsStringSection(DBTable oSmsStringSection, ServicesInfo serviceInfo)
        {
            INotification oTreat;
            string strToAdd = null;

            //Event Messages
            foreach (ILogicEvent oEvent in serviceInfo.Events)
            {
                foreach (ILogicEventState state in oEvent.States)
                {
                    if (state.Treatments != null)
                    {
                        oTreat = state.Treatments[eServiceType.Sms];
                        if (oTreat != null)
                        {
                            strToAdd = oTreat.ExportedMessage;
                            oSmsStringSection.AddBytes(strToAdd, BaseConverter.StringToByte(strToAdd));
                        }
                    }
                }
            }

            //Trend Messages
            if (serviceInfo.TrendEvent != null)
            {
                // Trend messages are written only when the application has a trend event,
                // mirroring the outgoing-event section.
                foreach (ITrendEventState state in serviceInfo.TrendEvent.States)
                {
                    if (state.Treatments != null)
                    {
                        oTreat = state.Treatments[eServiceType.Sms];
                        if (oTreat != null)
                        {
                            strToAdd = oTreat.ExportedMessage;
                            oSmsStringSection.AddBytes(strToAdd, BaseConverter.StringToByte(strToAdd));
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Writes a two-byte record count followed by one six-byte record per SMS treatment,
        /// covering logic event states first and then trend states. It also stores the expanded
        /// message on each treatment.
        /// </summary>
        private void pBuildOutgoingEventSection(DBTable oOutgoingEvent, ServicesInfo servicesInfo)
        {
            byte[] retVal = new byte[DIM_SMS_OUT_EVENT_HEADER];  /* 2 bytes - number of events in section*/
            byte[] OneResult = null;
            byte[] offSet = new byte[2];  /* we know that this size is 2 bytes */
            DBTable.ByteArray conData = new DBTable.ByteArray();

            INotification oTreat;
            int iNumEventsInSection = 0;
            int iStringsOffSet = 0;
            string strEventName, strExportedMessage;

            foreach (ILogicEvent logicEvent in servicesInfo.Events)
            {
                foreach (ILogicEventState state in logicEvent.States)
                {
                    if (state.Treatments != null)
                    {
                        oTreat = state.Treatments[eServiceType.Sms];

                        if (oTreat != null)
                        {
                            // A fresh record per SMS treatment. Byte 3 is never assigned and stays
                            // zero.
                            OneResult = new byte[DIM_SMS_OUT_EVENT_DESCRIPTION];
                            iNumEventsInSection++;

                            // ExportIndex and the state value are cast to byte, so values above
                            // 255 keep only their low eight bits.
                            OneResult[0] = (byte)logicEvent.ExportIndex;
                            OneResult[1] = (byte)state.Value;

                            // Group destinations are the group index plus 128, so a group index of
                            // 128 or more overflows the byte cast.
                            OneResult[2] = (byte)GetDestinationIndex(oTreat, servicesInfo.AddressBook);

                            // This label replaces any placeholder whose tag has an empty FwName in
                            // BuildExportedMessage.
                            strEventName = logicEvent.Name + " - " + state.DisplayName;
                            strExportedMessage = BuildExportedMessage(strEventName, oTreat.Message, servicesInfo.EventTags);
                            // Written back to the treatment so pBuildSmsStringSection emits the
                            // expanded text rather than the raw Message.
                            oTreat.ExportedMessage = strExportedMessage;

                            // The offset is the running total of earlier strings, each counted as
                            // length plus terminator. Messages of 5 and 7 characters give offsets
                            // 0 and 6, and a third message starts at 14. Convert.ToUInt16 throws
                            // OverflowException once the total passes 65535.
                            offSet = BaseConverter.SwapBytes(BitConverter.GetBytes(Convert.ToUInt16(iStringsOffSet)));
                            offSet.CopyTo(OneResult, 4);
                            iStringsOffSet += strExportedMessage.Length + DIM_STRING_TERMINATOR;

                            conData.AddRange(OneResult);
                        }//if
                    }//if
                }
            }//foreach

            if (servicesInfo.TrendEvent != null)
            {
                foreach (ITrendEventState state in servicesInfo.TrendEvent.States)
                {
                    if (state.Treatments != null)
                    {
                        oTreat = state.Treatments[eServiceType.Sms];

                        if (oTreat != null)
                        {
                            OneResult = new byte[DIM_SMS_OUT_EVENT_DESCRIPTION];
                            iNumEventsInSection++;

                            // Every trend record uses the trend event's key and differs only by
                            // state value. Convert.ToByte throws rather than truncating if the key
                            // does not fit a byte.
                            OneResult[0] = Convert.ToByte(servicesInfo.TrendEvent.EventKey);
                            OneResult[1] = (byte)state.Value;

                            OneResult[2] = (byte)GetDestinationIndex(oTreat, servicesInfo.AddressBook);

                            // Trend labels are the state name alone, without the event-name prefix
                            // used for logic events.
                            strEventName = state.Name;
                            strExportedMessage = BuildExportedMessage(strEventName, oTreat.Message, servicesInfo.EventTags);
                            oTreat.ExportedMessage = strExportedMessage;

                            offSet = BaseConverter.SwapBytes(BitConverter.GetBytes(Convert.ToUInt16(iStringsOffSet)));
                            offSet.CopyTo(OneResult, 4);
                            iStringsOffSet += strExportedMessage.Length + DIM_STRING_TERMINATOR;

                            conData.AddRange(OneResult);
                        }//if
                    }//if
                }
            }//foreach

            // The count is only known after both loops, so the header is built last but added to
            // the table before the records.
            retVal = BaseConverter.SwapBytes(BitConverter.GetBytes(Convert.ToUInt16(iNumEventsInSection)));

            oOutgoingEvent.AddBytes("Header", retVal);
            oOutgoingEvent.AddBytes("Descrition", conData);
            return;
        }

        /// <summary>
        /// Writes, in order: a zero byte, the helper's retry data, the phone-number count, the
        /// location string size, and two offsets into the variable SMS area. For example, a
        /// location type of "Home" (4 characters) gives size 5, location offset 0 and phone-book
        /// offset 5.
        /// </summary>
        private void pBuildInOutResSection(DBTable oInOutResSection, ServicesInfo servicesInfo)
        {
            // Expects the SMS entry in Services to be an ISMSService. The cast throws if it is
            // another type.
            ISMSService sms = (ISMSService)servicesInfo.Services[eServiceType.Sms];
            int iSizeOfLocation = 0;
            int iOffsetToLocation = 0;

            oInOutResSection.Add("Unused", (byte)0);
            oInOutResSection.Add("Retray Params", m_helper.GetRetryData(sms.RetryInterval, sms.NumberOfRetries));
            // Cast to byte, so more than 255 phone numbers would wrap around.
            oInOutResSection.Add("Number of phone nr", (byte)servicesInfo.AddressBook.NumberOfPhoneNumbers);

            // The location string takes its characters plus one terminator byte.
            iSizeOfLocation = sms.Location.Type.Length + DIM_STRING_TERMINATOR;
            oInOutResSection.Add("Size of location string", (byte)iSizeOfLocation);

            // The location string opens the variable area, so its offset is always zero here.
            oInOutResSection.AddBytes("Offset to Res String", BaseConverter.SwapBytes(BitConverter.GetBytes(Convert.ToUInt16(iOffsetToLocation))));

            // The phone book starts right after the location string, so its offset equals the
            // location string size.
            iOffsetToLocation += iSizeOfLocation;

            // Offset  to the Sms Resources
            oInOutResSection.AddBytes("Offset to phone book", BaseConverter.SwapBytes(BitConverter.GetBytes(Convert.ToUInt16(iOffsetToLocation))));
        }
       
        /// <summary>
        /// Fills the variable SMS table with the helper's location string followed by the encoded
        /// SMS address book.
        /// </summary>
        private void pBuildSmsVariableInfo(DBTable oSmsVariableSection, ServicesInfo serviceInfo)
        {

            byte index = 0;
            DBTable.ByteArray oLocationString =
                m_helper.TranslateLocationString(eServiceType.Sms);

            // index starts at zero and is passed by reference to the helper. The extra arguments
            // (false, 0, null) go straight through.
            DBTable.ByteArray oResourcesSection =
                m_helper.TranslateAddressBook(eServiceType.Sms, false, 0, null, SMS_AREA_IDX,
                                               ref index);
            // The location string must come first: pBuildInOutResSection writes offset 0 for it
            // and puts the phone book right after it.
            oSmsVariableSection.AddBytes("LocationString", oLocationString);
            oSmsVariableSection.AddBytes("Phone Numbers", oResourcesSection);
        }

        /// <summary>
        /// Builds one table per target: UI templates, SMS, web, email and print. Each table gets a
        /// two-byte record count at its front.
        /// </summary>
        private void pTranslateEventArea(DBArea oArea, ServicesInfo servicesInfo)
        {
            //Events notificationArea to build
            /*The Event Area Will Hold 5 Sections:
             * 1. Template Section
             * 2. Sms Section
             * 3. Web Section  
             * 4. Email Section
             * 5. Print Section
             */

            DBTable oEventTemplateSection = (DBTable)DatabaseFactory.CreateTable(eDBTable.ActionsTable);
            // Each counter counts the records written to its table. It also numbers the field
            // names so they stay distinct within that table.
            short EventTemplatesCount = 0;

            DBTable oWebSection = (DBTable)DatabaseFactory.CreateTable(eDBTable.RemoteAccessActionTable);
            short WebSectionCount = 0;

            DBTable oSmsSection = (DBTable)DatabaseFactory.CreateTable(eDBTable.SmsEventActionsTable);
            short SmsSectionCount = 0;

            DBTable oMailSection = (DBTable)DatabaseFactory.CreateTable(eDBTable.EMailActionTable);
            short MailSectionCount = 0;

            DBTable oPrintSection = (DBTable)DatabaseFactory.CreateTable(eDBTable.PrintActionTable);
            short PrintSectionCount = 0;

            foreach (ILogicEvent oEvent in servicesInfo.Events)
            {
                foreach (ILogicEventState state in oEvent.States)
                {
                    // Disabled states produce no record in any table.
                    if (state.IsEnabled)
                    {
                        // Template records depend only on SendUI, not on Treatments, because
                        // pAddTreatment always writes a record for eServiceType.Action.
                        if (oEvent.SendUI)
                        {
                            pAddTreatment(oEventTemplateSection, state, eServiceType.Action, servicesInfo, oEvent, state, ref EventTemplatesCount);
                        }

                        if (state.Treatments != null)
                        {
                            // A service table gets a record only when the state has a treatment
                            // for that service. For each state, strings enter m_StringTable in
                            // this order: template, SMS, email, web, print.
                            pAddTreatment(oSmsSection, state, eServiceType.Sms, servicesInfo, oEvent, state, ref SmsSectionCount);
                            pAddTreatment(oMailSection, state, eServiceType.Email, servicesInfo, oEvent, state, ref MailSectionCount);
                            pAddTreatment(oWebSection, state, eServiceType.Web, servicesInfo, oEvent, state, ref WebSectionCount);
                            pAddTreatment(oPrintSection, state, eServiceType.Printer, servicesInfo, oEvent, state, ref PrintSectionCount);
                        }//if
                    }//if
                }
            }// foreach

            // The counts are final only after the loop, so each header is inserted at position 0
            // instead of appended. GetBytes on a short yields two bytes.
            oEventTemplateSection.Insert("Header", 0, BaseConverter.SwapBytes(BitConverter.GetBytes(EventTemplatesCount)));
            oSmsSection.Insert("Header", 0, BaseConverter.SwapBytes(BitConverter.GetBytes(SmsSectionCount)));
            oMailSection.Insert("Header", 0, BaseConverter.SwapBytes(BitConverter.GetBytes(MailSectionCount)));
            oWebSection.Insert("Header", 0, BaseConverter.SwapBytes(BitConverter.GetBytes(WebSectionCount)));
            oPrintSection.Insert("Header", 0, BaseConverter.SwapBytes(BitConverter.GetBytes(PrintSectionCount)));

            //Add to Event Area
            oArea.AddTable(oEventTemplateSection);
            // Tables enter the area as template, SMS, web, email, print, which differs from the
            // order of the pAddTreatment calls above.
            oArea.AddTable(oSmsSection);
            oArea.AddTable(oWebSection);
            oArea.AddTable(oMailSection);
            oArea.AddTable(oPrintSection);
        }

        /// <summary>
        /// Adds one record for the state when it has a treatment for srvType, and always for
        /// eServiceType.Action. Every record holds the event export index and state value as bytes.
        /// Service records also carry a destination index and a zero failure byte, and use the
        /// expanded message. The counter rises only when a record is written. oState and state get
        /// the same argument from every caller here.
        /// </summary>
        private void pAddTreatment(DBTable oDBTable, ILogicEventState oState, eServiceType srvType, ServicesInfo servicesInfo, ILogicEvent logicEvent, ILogicEventState state, ref short iEventStatesCount)
        {
            INotification oTreat = oState.Treatments != null ? oState.Treatments[srvType] : null;
            if (oTreat != null
                || srvType == eServiceType.Action)
            {
                oDBTable.Add("Index of event " + iEventStatesCount.ToString(),
                                       (byte)logicEvent.ExportIndex);
                oDBTable.Add("Value of the event " + iEventStatesCount.ToString(),
                                       (byte)state.Value);
                // Joined with "-" and no spaces, unlike the " - " label in
                // pBuildOutgoingEventSection. Action records use this plain label as their string.
                String evtStateName = logicEvent.Name + "-" + state.DisplayName;
                string exportedMessage = evtStateName;

                // An Action call with null Treatments is allowed: oTreat stays null, and this
                // block, which dereferences it, is skipped.
                if (srvType != eServiceType.Action)
                {
                    oDBTable.Add("Destination Index of the event " + iEventStatesCount.ToString(),
                                           (byte)GetDestinationIndex(oTreat, servicesInfo.AddressBook));
                    oDBTable.Add("Failure index of the event " + iEventStatesCount.ToString(),
                                           (byte)0);
                    exportedMessage = BuildExportedMessage(evtStateName, oTreat.Message, servicesInfo.EventTags);
                    oTreat.ExportedMessage = exportedMessage;
                }
                m_StringTable.AddString(exportedMessage);
                // The value stored is whatever Offset reports after the string is added, narrowed
                // to short. Values above 32767 wrap.
                short offset = (short)m_StringTable.Offset;
                oDBTable.AddNumber("Offset in string area of the event state " + iEventStatesCount.ToString(),
                                        offset);

                iEventStatesCount++;
            }
        }

        /// <summary>
        /// Method to translate the notification destination
        /// to the client addressing.
        /// This datum should be passed.
        /// </summary>
        /// <returns></returns>
        protected int GetDestinationIndex(INotification oTreat, IAddressBook addBook)
        {
            // For a group destination, the result is the group index plus 128, so group index 2
            // gives 130; an unknown group key gives 0. For a contact, the result is its position
            // among contacts that have the treatment's service. For example, with contacts A (has
            // it), B (lacks it) and C (has it), targeting C gives 1. An unmatched contact also
            // gives 0.
            int retVal = 0;
            if (oTreat.DestinationGroup)
            {
                IGroup grp = addBook.GetGroup(oTreat.DestinationKey);
                if (grp != null)
                {
                    retVal = grp.Index + GROUP_START_INDEX;
                }
            }
            else
            {
                // Requires at least one group. Contacts are looked up only in the first group.
                IGroup defaultGrp = addBook.Groups[0];
                int index = 0;

                foreach (IContact c in defaultGrp.Contacts)
                {
                    // Contacts lacking this service are not counted, so positions match a list of
                    // eligible contacts only.
                    if (c.GetProperty(oTreat.ServiceType) != null)
                    {
                        if (c.Key == oTreat.DestinationKey)
                        {
                            retVal = index;
                            break;
                        }
                        index++;
                    }
                }
            }
            return retVal;
        }

        /// <summary>
        /// Method to replace variables like : $_name 
        /// to the user variable name.
        /// </summary>
        /// <returns></returns>
        protected string BuildExportedMessage(string eventName, string message, IEnumerable<INotificationTag> tags)
        {
            // Tags apply in sequence, so a later tag can match text produced by an earlier
            // replacement. A tag whose FwName is empty has its placeholder replaced by eventName;
            // for example, "$_name tripped" becomes "Door - Open tripped". ToolName must not be
            // empty, since string.Replace throws ArgumentException for an empty search value.
            string retVal = message;
            foreach (INotificationTag tag in tags)
            {
                string toolName = tag.ToolName;
                string fwName = tag.FwName;
                if (fwName != "")
                {
                    // The Contains check only skips a Replace that would change nothing. The
                    // event-name branch calls Replace unconditionally with the same effect.
                    if (retVal.Contains(toolName))
                    {
                        retVal = retVal.Replace(toolName, fwName);
                    }
                }
                else  //insert event name
                {
                    retVal = retVal.Replace(toolName, eventName);
                }
            }
            return retVal;
        }

        #endregion
    }
    #region Specific Classes

    /// <summary>
    /// Specific Class to Hold the Information Needed For Building the Services Area.
    /// </summary>
    class ServicesInfo
    {
        #region Private Members

        /// <summary>
        /// These fields are a snapshot taken at construction. The properties return the stored
        /// references without reading the application again.
        /// </summary>
        private ITrendEvent m_TrendEvent;
        private IAddressBook m_AddressBook;
        private IEnumerable<INotificationTag> m_EventTags;
        private IEnumerable<IEvent> m_Events;
        private IServices m_Services;
        private IHWResources m_Resources;

        #endregion

        #region Constructor

        /// <summary>
        /// Creates an instance of type ServicesInfo.
        /// </summary>
        /// <param name="app">The Active Application.</param>
        public ServicesInfo(IApplication app)
        {
            // Events, notification tags and the trend event come only from DeviceApplications[0].
            // That entry needs a device and a trend container. AddressBook and TrendEvent may be
            // null; the callers check for that.
            m_AddressBook = app.AddressBook;
            m_Events = app.DeviceApplications[0].Events;
            m_Services = app.Services;
            m_EventTags = app.DeviceApplications[0].Device.DefaultNotificationTags;
            m_TrendEvent = app.DeviceApplications[0].TrendContainer.TrendEvent;
            m_Resources = app.Resources;
        }


        #endregion

        #region Public Properties

        public ITrendEvent TrendEvent
        {
            get { return m_TrendEvent; }
        }

        public IServices Services
        {
            get { return m_Services; }
        }

        public IHWResources Resources
        {
            get { return m_Resources; }
        }

        public IEnumerable<IEvent> Events
        {
            get { return m_Events; }
        }

        public IEnumerable<INotificationTag> EventTags
        {
            get { return m_EventTags; }
        }

        public IAddressBook AddressBook
        {
            get { return m_AddressBook; }
        }

        #endregion

        #region Public Methods

        public int GetNumberOfContacts(eServiceType serviceType)
        {
            // Returns 0 when the application has no address book, instead of throwing.
            int retVal = 0;

            if (m_AddressBook != null)
            {
                retVal = m_AddressBook.GetNumberOfContacts(serviceType);
            }
           
            return retVal;
        }

        #endregion
    }
    #endregion
}
