namespace JALBERIO.FX.BALComponents
{
    /// <summary>
    /// Firmware function block types of the application objects.
    /// </summary>
    public enum FunctionBlockType : short
    {
        /// <summary>
        /// Extension module block: the "Extension Modules" objects (gateway, IOM; 073's GatewayObject uses 1302).
        /// </summary>
        EXTMOD = 1302,
    }
}
