/*
 * Minimal protocol profile identified by its eProtocolProfiles Type.
 */
namespace JALBERIO.Common.Network
{
    public interface IProtocolProfile
    {
        eProtocolProfiles Type
        {
            get;
        }
    }
}
