/*
 * Lists the parse progress events and declares the callback that receives each one together with a
 * device application ID.
 */
namespace JALBERIO.Common.Application.Data
{
    public enum eParseEvent
    {
        /// <summary>
        /// The members without values take 0 to 16, ending with ApplicationLoaded, so the explicit
        /// values 17 to 37 below never share a value with them.
        /// </summary>
        LoadingApplicationHeader,
        LoadingNetworkProfile,
        LoadingN2Profile,
        LoadingLONProfile,
        LoadingBACnetProfile,
        LoadingAddressBook,
        LoadingDeviceApplication,
        LoadingDisplays,
        LoadingEvents,
        LoadingTrends,
        LoadingServices,
        LoadingHwResources,
        LoadingConditions,
        LoadingGateways,
        LoadingExport,
        LoadingDeviceNetworkStructure,
        ApplicationLoaded,

        // Members the callers use under these names.
        DeviceApplicationsBegin = 17,
        ServicesBegin = 18,
        eParseApdEvents = 19,
        TrendsBegin = 20,
        PARSING_GATEWAY_DEVICES = 21,
        Template_conditions = 22,
        BACnet_profile = 23,
        NetworkProfilesBegin = 24,
        eParseApdDisplays = 25,
        PARSING_EXPORT = 26,
        PARSING_LON_PROFILE = 27,
        Address_book = 28,
        ParsingCompleted = 29,
        ProgressParseDeviceAppStarted = 30,
        PARSING_HW_RESOURCES = 31,
        Application_header = 32,
        CurrentPart = 33,
        PostProcessing = 34,
        READY_TO_USE = 35,
        LoadingProgressStep = 36,
        PARSING_N2_PROFILE = 37,
    };

    public interface IParseEventHandler
    {
        void HandleEvent(eParseEvent ParseEvent, int nDeviceAppID);
    };
}
