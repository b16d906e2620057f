/*
 * Enumerates pointer kinds; None is zero and the rest number upward from one.
 */
namespace JALBERIO.FX.Common.Database
{
    public enum ePointer
    {
        None = 0,
        Objects,
        NV,
        CP,
        N2,
        LON,
        CPValues,
        Extended,
        GlobalTable,
        ArrayStruct
    }
}
