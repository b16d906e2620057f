/*
 * Numbers the BACnet services and the file access and file id codes, using explicit values where
 * the order differs from the numbers. The services are grouped by kind rather than by number. The
 * forty members cover each value from 0 to 39 exactly once, which matches the bit positions of the
 * protocol-services-supported bit string.
 */
namespace JALBERIO.BACnet.Core
{
    public enum eBACnetServicesSupported
    {
        acknowledgeAlarm=0,
        confirmedCOVNotification=1,
        confirmedEventNotification=2,
        getAlarmSummary=3,
        getEnrollmentSummary=4,
        /// <summary>
        /// This is listed with the alarm services, yet its number, 39, is the highest. Because
        /// every value is explicit, reordering the listing changes no numbers.
        /// </summary>
        getEventInformation=39,
        subscribeCOV=5,
        subscribeCOVProperty=38,
        lifeSafetyOperation=37,

        atomicReadFile=6,
        atomicWriteFile=7,
		
        addListElement=8,
        removeListElement=9,

        createObject=10,
        deleteObject=11,

        readProperty=12,
        readPropertyConditional=13,
        readPropertyMultiple=14,
        readRange=35,

        writeProperty=15,
        writePropertyMultiple=16,

        deviceCommunicationControl=17,
        confirmedPrivateTransfer=18,
        confirmedTextMessage=19,
        reinitializeDevice=20,

        vtOpen=21,
        vtClose=22,
        vtData=23,
		
        authenticate=24,
        requestKey=25,

        iAm=26,
        iHave=27,

        unconfirmedCOVNotification=28,
        unconfirmedEventNotification=29,
        unconfirmedPrivateTransfer=30,
        unconfirmedTextMessage=31,

        timeSynchronization=32,
        utcTimeSynchronization=36,
        whoHas=33,
        whoIs=34,
    }

    public enum eBACnetFileAccessMethod
    {
        RecordAccess = 0,
        StreamAccess
    }

    /// <summary>
    /// These codes are explicit and not sequential: PullP2P (138) and PushP2P (139) are numerically
    /// below Firmware (198), although they are listed after it.
    /// </summary>
    public enum eBACnetFileId
    {
        Firmware = 198,
        Application = 199,
        ZippedApplication = 200,
        PullP2P = 138,
        PushP2P = 139,
    }
}
