namespace JALBERIO.FX.Compilers.BACnet.Interfaces
{
    /// <summary>
    /// The value string is stored as given, with no check.
    /// </summary>
    public interface IBACnetCompilerPropSA : IBACnetCompilerProp
    {//Propietats =============================================================================================================
        /// <summary>
        /// Tant sols el valor, no la clau o propietat
        /// </summary>
        string PropertyValue
        {
            get;
        }
    }
}
