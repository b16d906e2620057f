namespace JALBERIO.Common.Network.LON
{
    /// <summary>
    /// How a LON profile is built; each mode has its own factory method.
    /// </summary>
    public enum eLONPluginMode
    {
        FastMap,
        FixedMap,
        BackwardCompatibility,

        // Members the callers use under these names.
        LogicConfig = 5,
        unknown = 6,
        ecOnline = 7,
        ReverseEngineering = 8,
        ForwardEngineering = 9,
        DeviceCommissioning = 10,
    }

}
