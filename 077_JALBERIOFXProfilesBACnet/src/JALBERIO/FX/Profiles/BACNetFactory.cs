/*
 * Supplies IBACnetConfig callers with the object returned by BACnetConfiguration.GetInstance on
 * each call.
 */
using JALBERIO.Common.Network.BACnet;
using JALBERIO.FX.Profiles.BACnet.Configuration;

namespace JALBERIO.FX.Profiles
{
    public class BACNetFactory : IBACnetFactory
    {
        public IBACnetConfig CreateBACnetConfig()
        {
            return BACnetConfiguration.GetInstance();
        }
    }
}
