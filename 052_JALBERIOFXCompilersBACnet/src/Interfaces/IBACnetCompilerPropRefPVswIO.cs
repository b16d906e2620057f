/*
 * Adds a commandable flag to a hex-string reference. The implementing class fixes Length at 3
 * bytes.
 */
namespace JALBERIO.FX.Compilers.BACnet.Interfaces
{
    public interface IBACnetCompilerPropRefPVswIO : IBACnetCompilerPropRef
    {//Propietats =============================================================================================================
        bool IsCommandable
        {
            get;
        }
    }
}
