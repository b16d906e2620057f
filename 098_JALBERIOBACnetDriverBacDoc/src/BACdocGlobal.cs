using JALBERIOBacDocLib;


namespace JALBERIO.BACnet.Driver.BacDoc
{
    /// <summary>
    /// Values run in sequence from 0 except where set explicitly: dtDestination is 85 and
    /// dtGroupMember restarts the count at 89, so inserting a member shifts every later value.
    /// </summary>
    enum BACdocDataType
    {
        dtNull,
        dtBool,
        dtUnsigned,
        dtInt,
        dtReal,
        dtDouble,
        dtOctet,
        dtString,
        dtBitstring,
        dtEnum,
        dtDate,
        dtTime,
        dtObjId,
        dtDestination = 85, /* used in notifications */
        dtDevObjPropRef,    /* used for future device profiles */
        dtDevObjRef,        /* used in object_list property */
        dtGroupMember = 89,	/* used in local object list */
        dtStringArray,      /* used for comparing IP port strings */
        dtAction,           /* used for action command results */
        dtCalendar,         /* used for calendar entry */
        dtUnsignedArray,    /* used for cal debug purposes */
        dtBinaryArray,      /* used for cal debug purposes */
        dtRealArray,        /* used for cal debug purposes */
        dtTimeStamps,       /* used for event notifications */
        dtGroupValue,	    /* used in local object list */
        dtObjectList,      /* used for CL objects */
        dtDateTime,
        dtEmpty,            /* for services that require an empty object */
        dtComplex           /* user manages items */
    }
    /// <summary>
    /// Driver error codes are negative and sit between -114 and -126; positive results from the
    /// driver mean a request is still in progress.
    /// </summary>
    enum BACdocErrors 
    {
        InvalidDestinationAddr = -114,
        InvalidResponse = -115,
        AbortReceived = -116,
        RejectReceived = -117,
        ErrorReceived = -118,
        NoMoreSegments = -119,
        CannotSendSegmentedCACK = -120,
        TransmitPacketTooLarge = -121,
        NoPacketsAvailable = -122,
        InvalidRequestHandle = -123,
        NoFreeCacheSlots = -124,
        InvalidTag = -125,
        InvalidPassword = -126,
    }

}
