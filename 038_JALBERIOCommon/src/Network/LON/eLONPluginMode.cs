namespace JALBERIO.Common.Network.LON
{
    /// <summary>
    /// How a LON profile is built; each mode has its own factory method.
    /// </summary>
    public enum eLONPluginMode
    {
        FastMap,
        FixedMap,
        BackwardCompatibility
    }

}
