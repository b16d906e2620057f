namespace JALBERIO.Common.Network.N2
{
    public interface IPRNHeader
    {
        string ApplicationGroup 
        { get; }
        string ApplicationName 
        { get; }
        string DeviceGroup 
        { get; }
        string DeviceName 
        { get;}
        string EngineeringUnits 
        { get;} // No se usa. Dejado para mantener el formato del archivo original
    }
}
