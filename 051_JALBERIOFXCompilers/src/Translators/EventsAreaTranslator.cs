namespace JALBERIO.FX.Compilers.Translators {
    using System;
    using System.Collections.Generic;
    using JALBERIO.FX.Common.Database;
    using JALBERIO.Utilities.Converters;
    using JALBERIO.Utilities.DesignByContract;
    using JALBERIO.Utilities.Collections.Generics;
    using JALBERIO.Common.Items;
    using JALBERIO.Common.Application;
    using JALBERIO.Common.Application.Compiler;
    using JALBERIO.Common.Services;
    using JALBERIO.Common.Events;
    using JALBERIO.Common.Types;
    using JALBERIO.Utilities.Generics;
    
    /// <summary>
    /// This class provides the facility to translate a <see cref="JALBERIO.Common.Application.IDevice"/>}EventSet structure into an event table.
    /// </summary>
    public class EventsAreaTranslator : AreaTranslator {

        /// <summary>
        /// The Events Information. This structure is compound by the services set and the events collection.
        /// </summary>
        public class EventInfo{
            #region + Constructor +
            /// <summary>
            /// Creates a new instance of the class using a IApplication
            /// </summary>
            /// <param name="app"></param>
            /// <param name="devApp"></param>
            public EventInfo(IApplication app, IDeviceApplication devApp) {
                this.m_Services = app.Services;
                this.m_Events = devApp.Events;
            }
            #endregion

            #region + Properties +
            /// <summary>
            /// The services.
            /// </summary>
            public IServices Services {
                get { return this.m_Services; }
            }

            /// <summary>
            /// The events.
            /// </summary>
            public IList<IEvent> Events {
                get { return this.m_Events; }
            }
            #endregion

            #region + Declarations +
            /// <summary>
            /// Obejct that represent the services structure.
            /// </summary>
            IServices m_Services;
            /// <summary>
            /// Collection containing the events.
            /// </summary>
            IList<IEvent> m_Events;
            #endregion
        }

        #region + Constants +
        private const Int16 FX06_EVENT_AREA_ID = 66;
        private const String EVENT_AREA_DESCRIPTION = "Events Table";

        private const Int32 DIM_VERSION_NUMBER = 1;
        private const Int32 DIM_NUMBER_OF_EVENTS = 1;

        private const Int32 DIM_EVENT_HEADER = DIM_VERSION_NUMBER + DIM_NUMBER_OF_EVENTS;

        private const Int32 DIM_EVENT_TYPE = 1;

        private const Int32 DIM_EVENT_CONFIG = 1;

        private const Int32 DIM_EVENT_REFERENCE = 2;

        private const Int32 DIM_OFFSET_TO_EVENT_CONDITION = 2;

        private const Int32 DIM_TREATMENT_DESCRIPTORS = 6;

        private const Int32 DIM_EVENT_DESCRIPTORS_TABLE =   DIM_EVENT_TYPE 
                                                          + DIM_EVENT_CONFIG
                                                          + DIM_EVENT_REFERENCE
                                                          + DIM_OFFSET_TO_EVENT_CONDITION
                                                          + DIM_TREATMENT_DESCRIPTORS;

        private const Int32 DIM_STATE_HEADER = 1;
        private const Int32 DIM_STATE_VALUE = 1;
        private const Int32 DIM_STATE_TREATMENT = 1;

        private const Int32 DIM_STATE_OPTION = DIM_STATE_VALUE
                                             + DIM_STATE_TREATMENT;

        private const Int32 BYTE_LENGTH = 8;
        #endregion
        #region + Declarations +
        private ICompilingDictionary m_References;
        #endregion
        #region + Properties +
        private ObservableSet<eServiceType> m_UsedServices;
        #endregion
        #region + Constructors +
        /// <summary>
        /// Creates a new instance of this class using the provided database
        /// </summary>
        /// <param name="db">A valid instance of <see cref="FwDatabase"/>.</param>
        public EventsAreaTranslator(FwDatabase db, ICompilingDictionary refereces):base(db) {
			this.m_References = refereces;
            this.m_UsedServices = new ObservableSet<eServiceType>();
		}
		#endregion

		#region + Methods +
		#region Public methods
		/// <summary>
        /// Translates the provided source into a AreaTranslator
        /// </summary>
        /// <param name="source">A valid instance object containing the structure. The source must be a <see cref="EventInfo"/>.</param>
        /// <returns>An instance of <see cref="DBArea"/> class representing the translated events, or null when there are no events.</returns>
		public override DBArea Translate(object source) {
            EventInfo eventInfo = source as EventInfo;
            Check.Assert(eventInfo != null, "source must be an EventsAreaTranslator.EventInfo");

            DBExtendedArea oArea = null;

            if (eventInfo.Events != null && eventInfo.Events.Count > 0) {

				oArea = new DBExtendedArea(FX06_EVENT_AREA_ID, eDBArea.Events);
				
                pCompileEventsArea(oArea, eventInfo.Events, eventInfo.Services);
            }

            return oArea;
        }
		#endregion

		private void pCompileEventsArea(DBArea eventArea, IList<IEvent> events, IServices oServices) {

            DBTable Header              = (DBTable)DatabaseFactory.CreateTable(eDBTable.EventHeader);
            DBTable Descriptors         = (DBTable)DatabaseFactory.CreateTable(eDBTable.EventDescriptors);
            DBTable Events              = (DBTable)DatabaseFactory.CreateTable(eDBTable.EventConditions);

            // Header is two bytes: a format version fixed at 1 and the event count cast to a byte,
            // so more than 255 events wrap the count silently.
            Header.AddBytes("Header", new byte[] { 1, (byte)events.Count });
            // Descriptors must be emitted before the conditions table because their offsets assume
            // the conditions start right after header plus descriptors.
            Descriptors.AddBytes("Descriptors",pCalculateEventDecriptorsTable(events,oServices));
            Events.AddBytes("Events",pCalculateEventsTable(events));

            // Table order is the on-device layout; the condition offsets computed in the
            // descriptors rely on Header, Descriptors, Events appearing in exactly this sequence.
            eventArea.AddTable(Header);
            eventArea.AddTable(Descriptors);
            eventArea.AddTable(Events);
        }

        private byte[] pCalculateEventDecriptorsTable(IList<IEvent> events, IServices oServices) {

            byte[] arrEventDescTable;

            byte[] arrEvtDescRow       = new byte[DIM_EVENT_DESCRIPTORS_TABLE];

            byte[] arrByte             = new byte[2];
            byte[] bValue              = new byte[2];

            Int32 iEndTable = 0;

            arrEventDescTable = new byte[events.Count * DIM_EVENT_DESCRIPTORS_TABLE];

            // Offsets are absolute from the area start. Example: 3 events give 2 + 10 * 3 = 32, so
            // the first event's condition block begins at byte 32.
            Int32 iConditionOffset = DIM_EVENT_HEADER 
                                + DIM_EVENT_DESCRIPTORS_TABLE
                                * events.Count;

            // The cast to ILogicEvent throws InvalidCastException if any list entry is a plain
            // IEvent.
            foreach (ILogicEvent Event in events) {

                arrEvtDescRow[0] = (byte)Event.Type;
                arrEvtDescRow[1] = pCalculateEventModeDescriptor(Event);
                // Manual events have no application reference, so they get zeros.
                bValue = new byte[DIM_EVENT_REFERENCE];
                if (Event.Type != eEventType.Manual) {
                    bValue = BaseConverter.HexToByte(m_References.GetApplicationReference(Event.EventKey));
                }
                bValue.CopyTo(arrEvtDescRow, 2);

                // Big-endian 16-bit offset; Convert.ToUInt16 throws OverflowException once the
                // offset passes 65535.
                arrByte = BaseConverter.SwapBytes(BitConverter.GetBytes(Convert.ToUInt16(iConditionOffset)));
                arrByte.CopyTo(arrEvtDescRow, 4);

                pCalculateTreatmentDescriptor(Event, oServices).CopyTo(arrEvtDescRow, 6);

                // The row buffer is reused for every event, so each field must be overwritten each
                // pass.
                arrEvtDescRow.CopyTo(arrEventDescTable, iEndTable);

                iEndTable += DIM_EVENT_DESCRIPTORS_TABLE;

                // Advances by one count byte plus two bytes per state, using all states, for the
                // events the conditions table writes (Logic and Manual); that table writes only
                // enabled states, so the two stay in step only when every state is enabled.
                if (Event.Type == eEventType.Logic_event | Event.Type == eEventType.Manual)
                    iConditionOffset += Event.States.Count * 2 + 1;
            } /* end ForEach Event */

            return arrEventDescTable;
        }

        private DBTable.ByteArray pCalculateEventsTable(IEnumerable<IEvent> events) {

            ILogicEventState tmpState;

            DBTable.ByteArray EventList     = new DBTable.ByteArray();
            DBTable.ByteArray Streams       = new DBTable.ByteArray();
            System.Collections.BitArray Options = new System.Collections.BitArray(BYTE_LENGTH, false);

            Int32 iSupportedStates = 0;

            foreach (ILogicEvent Event in events) {

                // Reset per event so each event's block carries only its own enabled states.
                iSupportedStates = 0;
                Streams.Clear();

                // Non-bitwise OR on bools; both sides are evaluated. Other event types contribute
                // no bytes at all to this table.
                if (Event.Type == eEventType.Logic_event 
                    | Event.Type == eEventType.Manual) {

                    foreach (ILogicEventState State in Event.States) {

                        if (State.IsEnabled) {

                            ++iSupportedStates;

                            Streams.Add((byte)State.Value);
                            //
                            // Set the options for the current state
                            //
                            tmpState = State;
                            // Cleared for every state so treatment bits from a previous state do
                            // not leak in.
                            Options.SetAll(false);

                            if(tmpState.Treatments != null)
                                for (int i = 0; i < tmpState.Treatments.Count; i++) {
                                    // One bit per treatment position; a ninth treatment would
                                    // index past the 8-bit array and throw.
                                    Options[i] = true;
                                    // Records every service type referenced by an enabled state.
                                    m_UsedServices.Add(tmpState.Treatments[i].ServiceType);
                                }
                            
                            // Calculate the ByteValue for the Options.
                            Streams.Add(BaseConverter.BitsToByte(Options));

                        }
                    } /* End foreach State */

                    // Per event: enabled-state count byte, then a value byte and an options byte
                    // per enabled state. Example: two enabled states give 1 + 2 * 2 = 5 bytes.
                    EventList.Add((byte)iSupportedStates);
                    EventList.AddRange(Streams);

                }
            } /* End Foreach event */

            return EventList;
        }
        private Byte pCalculateEventModeDescriptor(ILogicEvent logicEvent) {

            System.Collections.BitArray arrMode = new System.Collections.BitArray(BYTE_LENGTH, false);

            // Bits 3 and 4 both carry SendUI; bit 2 is acknowledgement; bit 1 marks broadcast and
            // bit 0 the non-broadcast case, so exactly one of those two is always set.
            arrMode[4] = logicEvent.SendUI; // Sign bit to corrispond to FX07
            arrMode[3] = logicEvent.SendUI;
            arrMode[2] = logicEvent.AckRequired;

            if (logicEvent.Broadcast) {
                arrMode[1] = true;
            } else {
                arrMode[0] = true;
            }

            return BaseConverter.BitsToByte(arrMode);
        }

        /// <summary>
        /// Translate the treatment descriptor to an array of bytes valid in the FX.
        /// </summary>
        /// <param name="LogicEvent"></param>
        /// <param name="services"></param>
        /// <returns></returns>
        protected Byte[] pCalculateTreatmentDescriptor(IEvent LogicEvent, IServices services) {

            // Six slots, one per service in enumeration order; more than six services would
            // overrun the array.
            Byte[] Treatment = new Byte[6];
            Byte bService;
            Int32 iPos = 0;
            bool defined = false;

            if (services != null) {

                foreach (IService item in services) {
                    defined = false;
                    if (item.Type != eServiceType.Unknown) {

                        if(LogicEvent.NotificationPriorities != null) {

                            foreach (INotificationPriority Priority in LogicEvent.NotificationPriorities) {

                                if (Priority.ServiceType == item.Type) {
                                    defined = true;
                                    // Low nibble is the service type, high nibble the priority;
                                    // the service keeps its position even when NoService leaves
                                    // its slot zero.
                                    bService = (byte)((byte)item.Type | Priority.Priority << 4);
                                    Treatment[iPos] = bService;
                                }
                            }  /* end foreach */
                        }  /* end if check null */

                        // Default priority fills the slot only for the FX06 format; other formats
                        // leave unmatched services at zero.
                        if (!defined && this.m_Database.DBFormat == eCDBApplicationFormat.Intermediate) {
                            bService = (byte)((byte)item.Type | item.DefaultPriority << 4);
                            Treatment[iPos] = bService;
                        }
                    }
                    // Advances for NoService entries too, keeping each slot aligned with the
                    // service's position in the set.
                    iPos++;
                }
            } /* End iIf */
            return Treatment;
        }
        #endregion
    }
}
