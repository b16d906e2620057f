namespace JALBERIO.FX.Devices.Iom
{
    /// <summary>
    /// Object an IOM channel is used as; the numbers are the Ids of the SupportedObjects of the
    /// IOM configuration file. None: the channel is not used.
    /// </summary>
    public enum ObjectType
    {
        None = 0,
        AI = 1,
        DI = 2,
        DIIC = 3,
        AO = 4,
        DO = 5
    }

    /// <summary>
    /// Kind of physical channel: universal input, digital input, analog output, digital output.
    /// </summary>
    public enum ObjectTypeName
    {
        UI,
        DI,
        AO,
        DO
    }
}
