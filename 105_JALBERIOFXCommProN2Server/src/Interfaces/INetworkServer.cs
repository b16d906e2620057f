using System.Collections.Generic;

namespace JALBERIO.FXCommProN2.Server.Interfaces
{
    /// <summary>
    /// This is the entry point to access all the available
    /// serial connection and associated IP dial up networks
    /// </summary>
    public interface INetworkServer : System.IDisposable
    {
        /// <summary>
        /// Lists the protocol-neutral interfaces. IN2NetworkServer lists the N2-typed ones.
        /// </summary>
        List< INetworkInterface> NetworkInterfaces { get; }
    }
}
