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
        DirectConnectPort = 3
    }
}
