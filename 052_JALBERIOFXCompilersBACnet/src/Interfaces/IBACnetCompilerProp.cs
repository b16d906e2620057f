namespace JALBERIO.FX.Compilers.BACnet.Interfaces
{
    /// <summary>
    /// Base contract of a property. Length is in bytes, and the runtime type of PropertyValue
    /// depends on the implementing class.
    /// </summary>
    public interface IBACnetCompilerProp
    {// Propietats públiques =====================================================================================================
        /// <summary>
        /// Iden of propietat en la CDB que us caldrà per ordenar la cdb. Aquesta informació sempre dins d'un service
        /// </summary>
        /// <res>Si es un Service retorna el CDB_Position segons la CDB, sinó retorna 0</res>
        ushort CDB_Position
        {
            get;
        }
        ushort Length
        {
            get;
        }
        object PropertyValue
        {
            get;
        }
    }
}
