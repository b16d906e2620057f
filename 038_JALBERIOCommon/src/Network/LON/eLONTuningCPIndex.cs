namespace JALBERIO.Common.Network.LON
{
    /// <summary>
    /// Resource indexes of the system tuning properties.
    /// </summary>
    public enum eLONTuningCPIndex
    {
        ReceiveHeartBeat = 48,
        SendHeartBeat    = 49,
        MinSendTime      = 52,
        COV              = 27,

        // Members the callers use under these names.
        ecOutsideAirTemp = 53,
        ecAverageOutdoorAirTemp = 54,
    }
}
