/*
 * Exposes the three notification priority bytes. The implementing class keeps only an empty string
 * as its base value.
 */
namespace JALBERIO.FX.Compilers.BACnet.Interfaces
{
    public interface IBACnetCompilerPropNotificationPrio : IBACnetCompilerProp
    {
        byte ToOffNormal
        {
            get;
        }
        byte ToFault
        {
            get;
        }
        byte ToNormal
        {
            get;
        }
    }
}
