/*
 * Contract for the engine's connection. It opens, closes and checks the connection, pings an IP
 * address, lists the installed Ethernet interfaces, and raises ConnectionStatusChangeEvent when
 * the state changes.
 */
using System.Collections.Generic;
using JALBERIO.FXCommProBacNet.Engine.AsyncEngine;
using JALBERIO.CommPro.Connection;

namespace JALBERIO.FXCommProBacNet.Engine.Connection
{
    public interface IConnectionManager
    {
        IConnectionParameters ConnectionParams { get;}
        void Connect();
        void Close();
        bool IsConnected();
        bool Ping(string ipAddress);

        System.Collections.Generic.IList<IEthernetNetworkInterface> GetInstalledEthernetNetworkInterface();

        event ConnectionStatusChangeHandler ConnectionStatusChangeEvent;
    }
}
