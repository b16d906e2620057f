/*
 * Holds the device object's properties, from system status and vendor data through protocol,
 * segmentation, APDU timing, time of day and address bindings. Device derives directly from
 * BACnetObject, so unlike the analog, binary and multistate classes it has no PresentValue,
 * StatusFlags, EventState or OutOfService. Every property is a virtual get/set over a private
 * field with no checks. CoreGenerator fills all of them from DeviceValues.xml, looking each up as
 * o:Device/o: followed by the property name.
 */
using System;

namespace JALBERIO.BACnet.Core
{
    [Serializable()]
    public class Device : BACnetObject
    {
        /// <summary>
        /// Each field stays null until assigned. Under [Serializable] the fields are stored by
        /// name, so renaming a field changes the serialized form even when the property keeps its
        /// name.
        /// </summary>
        private SystemStatus _SystemStatus;
        private VendorName _VendorName;
        private VendorIdentifier _VendorIdentifier;
        private ModelName _ModelName;
        private FirmwareRevision _FirmwareRevision;
        private ApplicationSoftwareVersion _ApplicationSoftwareVersion;
        private Location _Location;
        /// <summary>
        /// Spare2 and Spare1 share the Spare type but are separate fields, read from
        /// o:Device/o:Spare2/ and o:Device/o:Spare1/ respectively.
        /// </summary>
        private Spare _Spare2;
        private ProtocolVersion _ProtocolVersion;
        private ProtocolRevision _ProtocolRevision;
        private ProtocolServicesSupported _ProtocolServicesSupported;
        private ProtocolObjectTypesSupported _ProtocolObjectTypesSupported;
        /// <summary>
        /// ObjectList is filled from its own XML node like any other property; nothing here links
        /// it to the objects Generate creates.
        /// </summary>
        private ObjectList _ObjectList;
        private MaxAPDULength _MaxAPDULength;
        private SegmentationSupported _SegmentationSupported;
        private MaxSegmentsAccepted _MaxSegmentsAccepted;
        /// <summary>
        /// LocalTime and LocalDate are separate properties with their own XML nodes. Nothing here
        /// keeps them consistent with each other or with UTCOffset and DaylightSavingStatus.
        /// </summary>
        private LocalTime _LocalTime;
        private LocalDate _LocalDate;
        private UTCOffset _UTCOffset;
        private DaylightSavingStatus _DaylightSavingStatus;
        private APDUSegmentTimeout _APDUSegmentTimeout;
        private APDUTimeout _APDUTimeout;
        private NumberOfAPDURetries _NumberOfAPDURetries;
        private MaxMasters _MaxMasters;
        private MaxInfoFrames _MaxInfoFrames;
        /// <summary>
        /// The type of this field is DeviceAddressBinding, not the BACnetAddressBinding class, and
        /// CoreGenerator builds it through its parameterless constructor like the rest.
        /// </summary>
        private DeviceAddressBinding _DeviceAddressBinding;
        private DatabaseRevision _DatabaseRevision;
        private ActiveCOVSubscriptions _ActiveCOVSubscriptions;
        private FamilyID _FamilyID;
        private CustomerID _CustomerID;
        private ApplicationID _ApplicationID;
        private UniqueDeviceIdentifier _UniqueDeviceIdentifier;
        private SupportedServices _SupportedServices;
        private CharSet _CharSet;
        private FXStatus _FXStatus;
        private Spare _Spare1;

        /// <summary>
        /// Accessor
        /// </summary>
        public virtual SystemStatus SystemStatus
        {
            // The property name, not the field name, forms the XML element name that CoreGenerator
            // queries, so renaming SystemStatus means renaming o:SystemStatus in DeviceValues.xml.
            get { return this._SystemStatus; }
            set { this._SystemStatus = value; }
        }

        /// <summary>
        /// Accessor
        /// </summary>
        public virtual VendorName VendorName
        {
            get { return this._VendorName; }
            set { this._VendorName = value; }
        }

        /// <summary>
        /// Accessor
        /// </summary>
        public virtual VendorIdentifier VendorIdentifier
        {
            get { return this._VendorIdentifier; }
            set { this._VendorIdentifier = value; }
        }

        /// <summary>
        /// Accessor
        /// </summary>
        public virtual ModelName ModelName
        {
            get { return this._ModelName; }
            set { this._ModelName = value; }
        }

        /// <summary>
        /// Accessor
        /// </summary>
        public virtual FirmwareRevision FirmwareRevision
        {
            get { return this._FirmwareRevision; }
            set { this._FirmwareRevision = value; }
        }

        /// <summary>
        /// Accessor
        /// </summary>
        public virtual ApplicationSoftwareVersion ApplicationSoftwareVersion
        {
            get { return this._ApplicationSoftwareVersion; }
            set { this._ApplicationSoftwareVersion = value; }
        }

        /// <summary>
        /// Accessor
        /// </summary>
        public virtual Location Location
        {
            get { return this._Location; }
            set { this._Location = value; }
        }

        /// <summary>
        /// Accessor
        /// </summary>
        public virtual Spare Spare2
        {
            // CoreGenerator creates each property value fresh, so after Generate, Spare2 and
            // Spare1 hold different Spare instances, though a caller may assign one instance to
            // both.
            get { return this._Spare2; }
            set { this._Spare2 = value; }
        }

        /// <summary>
        /// Accessor
        /// </summary>
        public virtual ProtocolVersion ProtocolVersion
        {
            get { return this._ProtocolVersion; }
            set { this._ProtocolVersion = value; }
        }

        /// <summary>
        /// Accessor
        /// </summary>
        public virtual ProtocolRevision ProtocolRevision
        {
            get { return this._ProtocolRevision; }
            set { this._ProtocolRevision = value; }
        }

        /// <summary>
        /// Accessor
        /// </summary>
        public virtual ProtocolServicesSupported ProtocolServicesSupported
        {
            // This setter and the one for ProtocolObjectTypesSupported store whatever they are
            // given. Nothing here derives either value from the other members or from the classes
            // in this namespace.
            get { return this._ProtocolServicesSupported; }
            set { this._ProtocolServicesSupported = value; }
        }

        /// <summary>
        /// Accessor
        /// </summary>
        public virtual ProtocolObjectTypesSupported ProtocolObjectTypesSupported
        {
            get { return this._ProtocolObjectTypesSupported; }
            set { this._ProtocolObjectTypesSupported = value; }
        }

        /// <summary>
        /// Accessor
        /// </summary>
        public virtual ObjectList ObjectList
        {
            get { return this._ObjectList; }
            set { this._ObjectList = value; }
        }

        /// <summary>
        /// Accessor
        /// </summary>
        public virtual MaxAPDULength MaxAPDULength
        {
            // MaxAPDULength, SegmentationSupported and MaxSegmentsAccepted are set independently;
            // no setter reads the others.
            get { return this._MaxAPDULength; }
            set { this._MaxAPDULength = value; }
        }

        /// <summary>
        /// Accessor
        /// </summary>
        public virtual SegmentationSupported SegmentationSupported
        {
            get { return this._SegmentationSupported; }
            set { this._SegmentationSupported = value; }
        }

        /// <summary>
        /// Accessor
        /// </summary>
        public virtual MaxSegmentsAccepted MaxSegmentsAccepted
        {
            get { return this._MaxSegmentsAccepted; }
            set { this._MaxSegmentsAccepted = value; }
        }

        /// <summary>
        /// Accessor
        /// </summary>
        public virtual LocalTime LocalTime
        {
            get { return this._LocalTime; }
            set { this._LocalTime = value; }
        }

        /// <summary>
        /// Accessor
        /// </summary>
        public virtual LocalDate LocalDate
        {
            get { return this._LocalDate; }
            set { this._LocalDate = value; }
        }

        /// <summary>
        /// Accessor
        /// </summary>
        public virtual UTCOffset UTCOffset
        {
            get { return this._UTCOffset; }
            set { this._UTCOffset = value; }
        }

        /// <summary>
        /// Accessor
        /// </summary>
        public virtual DaylightSavingStatus DaylightSavingStatus
        {
            get { return this._DaylightSavingStatus; }
            set { this._DaylightSavingStatus = value; }
        }

        /// <summary>
        /// Accessor
        /// </summary>
        public virtual APDUSegmentTimeout APDUSegmentTimeout
        {
            // APDUSegmentTimeout, APDUTimeout and NumberOfAPDURetries are likewise stored
            // independently of each other.
            get { return this._APDUSegmentTimeout; }
            set { this._APDUSegmentTimeout = value; }
        }

        /// <summary>
        /// Accessor
        /// </summary>
        public virtual APDUTimeout APDUTimeout
        {
            get { return this._APDUTimeout; }
            set { this._APDUTimeout = value; }
        }

        /// <summary>
        /// Accessor
        /// </summary>
        public virtual NumberOfAPDURetries NumberOfAPDURetries
        {
            get { return this._NumberOfAPDURetries; }
            set { this._NumberOfAPDURetries = value; }
        }

        /// <summary>
        /// Accessor
        /// </summary>
        public virtual MaxMasters MaxMasters
        {
            // MaxMasters and MaxInfoFrames are plain stored values with no range applied here.
            get { return this._MaxMasters; }
            set { this._MaxMasters = value; }
        }

        /// <summary>
        /// Accessor
        /// </summary>
        public virtual MaxInfoFrames MaxInfoFrames
        {
            get { return this._MaxInfoFrames; }
            set { this._MaxInfoFrames = value; }
        }

        /// <summary>
        /// Accessor
        /// </summary>
        public virtual DeviceAddressBinding DeviceAddressBinding
        {
            get { return this._DeviceAddressBinding; }
            set { this._DeviceAddressBinding = value; }
        }

        /// <summary>
        /// Accessor
        /// </summary>
        public virtual DatabaseRevision DatabaseRevision
        {
            get { return this._DatabaseRevision; }
            set { this._DatabaseRevision = value; }
        }

        /// <summary>
        /// Accessor
        /// </summary>
        public virtual ActiveCOVSubscriptions ActiveCOVSubscriptions
        {
            get { return this._ActiveCOVSubscriptions; }
            set { this._ActiveCOVSubscriptions = value; }
        }

        /// <summary>
        /// Accessor
        /// </summary>
        public virtual FamilyID FamilyID
        {
            get { return this._FamilyID; }
            set { this._FamilyID = value; }
        }

        /// <summary>
        /// Accessor
        /// </summary>
        public virtual CustomerID CustomerID
        {
            get { return this._CustomerID; }
            set { this._CustomerID = value; }
        }

        /// <summary>
        /// Accessor
        /// </summary>
        public virtual ApplicationID ApplicationID
        {
            get { return this._ApplicationID; }
            set { this._ApplicationID = value; }
        }

        /// <summary>
        /// Accessor
        /// </summary>
        public virtual UniqueDeviceIdentifier UniqueDeviceIdentifier
        {
            get { return this._UniqueDeviceIdentifier; }
            set { this._UniqueDeviceIdentifier = value; }
        }

        /// <summary>
        /// Accessor
        /// </summary>
        public virtual SupportedServices SupportedServices
        {
            get { return this._SupportedServices; }
            set { this._SupportedServices = value; }
        }

        /// <summary>
        /// Accessor
        /// </summary>
        public virtual CharSet CharSet
        {
            get { return this._CharSet; }
            set { this._CharSet = value; }
        }

        /// <summary>
        /// Accessor
        /// </summary>
        public virtual FXStatus FXStatus
        {
            get { return this._FXStatus; }
            set { this._FXStatus = value; }
        }

        /// <summary>
        /// Accessor
        /// </summary>
        public virtual Spare Spare1
        {
            // Spare1 is declared after FXStatus, while Spare2 sits between Location and
            // ProtocolVersion. Their positions do not affect the XML lookup, which goes by name.
            get { return this._Spare1; }
            set { this._Spare1 = value; }
        }
    }
}
