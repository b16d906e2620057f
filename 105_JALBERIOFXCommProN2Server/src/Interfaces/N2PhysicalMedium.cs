namespace JALBERIO.FXCommProN2.Server.Interfaces
{
    /// <summary>
    /// Reported by IN2DataLink, IN2NetworkDevice and IN2NetworkDriver through their PhysicalMedium
    /// properties.
    /// </summary>
    public enum N2PhysicalMedium
    {        
        N2oRS485       = 0,
        N2oNullModem   = 1,
        N2oDialUpModem = 2,

        // Members the callers use under these names: the PC as master on the bus, the direct
        // (">HELO" gateway) link to one controller, the dial-up line.
        NONE = N2oRS485,
        RS485 = N2oRS485,
        Directed = N2oRS485,
        Transceiver = N2oRS485,
        DIRECT = N2oNullModem,
        IP = N2oNullModem,
        SinglePort = N2oNullModem,
        ComLinkLocal = N2oNullModem,
        MODEM = N2oDialUpModem,
        Switched = N2oDialUpModem,
        DirectConnectPort = 3
    }
}
