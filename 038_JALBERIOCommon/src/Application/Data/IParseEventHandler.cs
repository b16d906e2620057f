namespace JALBERIO.Common.Application.Data
{
    /// <summary>
    /// Progress stages reported to IParseEventHandler while a project file is being loaded.
    /// </summary>
    public enum eParseEvent
    {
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
        ApplicationLoaded
    };

    /// <summary>
    /// Receives loading progress; nDeviceAppID identifies the device application the event belongs
    /// to.
    /// </summary>
    public interface IParseEventHandler
    {
        void HandleEvent(eParseEvent ParseEvent, int nDeviceAppID);
    };
}
