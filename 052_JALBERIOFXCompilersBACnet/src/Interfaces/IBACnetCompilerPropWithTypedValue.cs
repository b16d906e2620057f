namespace JALBERIO.FX.Compilers.BACnet.Interfaces
{
    /// <summary>
    /// The text is parsed according to DataType when it is encoded.
    /// </summary>
    public interface IBACnetCompilerPropWithTypedValue : IBACnetCompilerProp
    {
        eDataType DataType
        {
            get;
        }

        /// <summary>
        /// El tipus de PropertyValue és en funció del DataType
        /// </summary>
        string PropertyValue
        {
            get;
        }
    }
}
