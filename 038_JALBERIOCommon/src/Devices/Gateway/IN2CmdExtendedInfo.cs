namespace JALBERIO.Common.Devices.Gateway
{
    /// <summary>
    /// N2 command entry with its default flag and the master device classes it supports.
    /// </summary>
    public interface IN2CmdExtendedInfo
    {
        bool IsDefault { get;}

        /// <summary>
        /// Returns the custom N2 command
        /// </summary>
        IN2ProtocolCommand N2Cmd { get;}

        /// <summary>
        /// Returns true if the supported master device class in the Gateway device database table includes the given master device class
        /// </summary>
        /// <param name="strMasterDeviceClass"></param>
        /// <returns></returns>
        bool IsMasterDeviceClassSupported(string strMasterDeviceClass);
    }
}
