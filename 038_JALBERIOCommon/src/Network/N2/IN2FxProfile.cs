/*
 * An N2 profile that adds custom points and a read-only COS flag.
 */
using JALBERIO.Common.Application;
using JALBERIO.Common.Devices;

namespace JALBERIO.Common.Network.N2
{
    public interface IN2FXProfile : IN2Profile
    {
        IN2CustomPoints CustomPoints
        { get; }
        bool UsingCOS
        { get; }
    }
}
