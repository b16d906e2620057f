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
        N2oDialUpModem = 2
    }
}
