/*
 * Steps and outcomes of opening a subnet: setting the device to idle or run, scanning, reading the
 * slave list and pass-through. Most steps have a matching error member.
 */
namespace JALBERIO.FXCommProN2.Client
{
    public enum eOpenSubNetResult
    {
        PassThroughNotSupported,
        SettingDeviceToIdle,
        SettingDeviceToIdleError,
        SettingDeviceToRun,
        SettingDeviceToRunError,
        SubNetScanning,
        SubNetScanningError,
        ReadingSlaveDeviceList,
        ReadingSlaveDeviceListError,
        DeviceListEmpty,
        EnablingPassThrough,
        DisablingPassThroughError,
        OpenSubNetProcedureOk,
        DeviceHasNoReplied,
        DeviceHasNacked,
        NotHandledError
    }
}
