namespace JALBERIO.BACnet.Driver.BacDoc
{
    /// <summary>
    /// Completion codes the driver gives beside the BACnet ones; they are the driver codes of
    /// BacNetStandardError (ReadMultiple_Error, Service_Polling_TimeOut, Jalberio_Error, Jalberio_Aborted).
    /// </summary>
    public enum BACnetMessagingError
    {
        BACNET_REJECT_PROPRIETARY = 51,
        BACNET_STILL_DEVICE_OBJECT = 52,
        BACNET_GENERAL_ERROR = -1001,
        ABORTED_BY_USER = -1002
    }

    /// <summary>
    /// Application tag of a value handed to a write; 0 sends a relinquish (NULL).
    /// </summary>
    public enum BACnetDataType
    {
        BACNET_NULL = 0,
        BACNET_BOOLEAN = 1,
        BACNET_UNSIGNED_INT = 2,
        BACNET_SIGNED_INT = 3,
        BACNET_FLOAT = 4,
        BACNET_DOUBLE = 5,
        BACNET_OCTET_STRING = 6,
        BACNET_CHARACTER_STRING = 7,
        BACNET_BIT_STRING = 8,
        BACNET_ENUMERATED = 9
    }

    /// <summary>
    /// Property identifiers the value conversions switch on; the pulse-rate pair is proprietary.
    /// </summary>
    public enum BACnetPropIdentifier
    {
        ACKED_TRANSITIONS = 0,
        ACK_REQUIRED = 1,
        COV_INCREMENT = 22,
        DESCRIPTION = 28,
        EFFECTIVE_PERIOD = 32,
        EVENT_ENABLE = 35,
        LOCATION = 58,
        MAX_INFO_FRAMES = 63,
        MAX_MASTER = 64,
        OBJECT_IDENTIFIER = 75,
        OBJECT_LIST = 76,
        OUT_OF_SERVICE = 81,
        EVENT_PARAMETERS = 83,
        POLARITY = 84,
        PRESENT_VALUE = 85,
        PRIORITY_ARRAY = 87,
        PROTOCOL_OBJECT_TYPES_SUPPORTED = 96,
        PROTOCOL_SERVICES_SUPPORTED = 97,
        STATE_TEXT = 110,
        STATUS_FLAGS = 111,
        OUTPUT_UNITS = 118,
        EVENT_TIME_STAMPS = 130,
        PULSERATE = 9200,
        PULSERATE_MAX_1s = 9201
    }
}
