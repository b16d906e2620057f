/*
 * Describes what a commissioning application offers: export strings for the application and its
 * display, the CDB format, the network and protocol profiles, and an application token.
 * ICommProN2Application extends it with a narrower ProtocolProfile.
 */
using JALBERIO.Common.Types;
using JALBERIO.Common.Network;
using JALBERIO.Common.Network.N2;
using JALBERIO.Common.Units;
using JALBERIO.Common.Application;

namespace JALBERIO.Common.CommPro
{
    public interface ICommissioningApplication 
    {        
        #region Properties
        string ApplicationExport { get; }
        string DisplayExport { get; }
        eCDBApplicationFormat CDBFormat { get; }
        INetworkProfile NetworkProfile { get; }
        IProtocolProfile ProtocolProfile { get; }
        string ApplicationToken { get; }
        #endregion
    }
}
