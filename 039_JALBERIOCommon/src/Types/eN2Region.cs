namespace JALBERIO.Common.Types
{
    /// <summary>
    /// N2 native regions of a type, by its native format (Type.N2TypeRegion).
    /// </summary>
    public enum eN2Region
    {
        TYPE_EcfType,
        TYPE_Float,
        TYPE_Unsigned8
    }
}
