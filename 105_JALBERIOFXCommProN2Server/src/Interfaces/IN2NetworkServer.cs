using System.Collections.Generic;

namespace JALBERIO.FXCommProN2.Server.Interfaces
{
    /// <summary>
    /// This is the entry point to access all the available
    /// serial connection and associated IP dial up networks
    /// </summary>
    public interface IN2NetworkServer : System.IDisposable
    {
        /// <summary>
        /// Typed to IN2NetworkInterface, so N2 members need no cast, unlike INetworkServer.
        /// </summary>
        List< IN2NetworkInterface> NetworkInterfaces { get; }
    }
}
