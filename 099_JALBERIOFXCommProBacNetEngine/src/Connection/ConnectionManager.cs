/*
 * Wraps a BACnet driver so callers can open and close it and hear about status changes. The
 * constructor builds a ConnectionParameters around the driver's current settings. Connect hands
 * that settings object back to the driver before opening it, so parameter edits made in between
 * take effect. Close stops polling, drains the worker queue, then closes the driver.
 * ConnectionParameters keeps only the connection type itself; its other properties read and write
 * the settings object it was built with.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.IO.Ports;
using JALBERIO.FxCommProBACnet.Driver;
using System.Net.NetworkInformation;
using System.Net.Sockets;
using JALBERIO.CommPro.Connection;
using JALBERIO.FXCommProBacNet.Engine.Core;


namespace JALBERIO.FXCommProBacNet.Engine.Connection
{
    #region ConnectionManager
    [Serializable]
    #pragma warning disable 1591
    class ConnectionManager : BaseEngineManager, IConnectionManager
    {
        private ConnectionParameters _params;
        private IBACnetDriver _iBACnetDriver = null;
        public event ConnectionStatusChangeHandler ConnectionStatusChangeEvent;

        public ConnectionManager(AsyncEngine.Worker w, IBACnetDriver d, PollingManager m) : base(w,m)
        {
            _iBACnetDriver = d;
            // The parameters wrap whatever settings object the driver returns here, so later
            // property edits change that object directly.
            _params = new ConnectionParameters(_iBACnetDriver.DriverSettings()); 
            _params.ParameterChanged += new EventHandler<EventArgs>(_parameterChanged);          
        }

        // IConnectionManager members
        public IConnectionParameters ConnectionParams
        {
            get
            {
                return _params;
            }
        }
    
        public void Connect()
        {
            // The settings are pushed before Open so the stack opens with the current address,
            // port, timeout and retry values.
            _iBACnetDriver.DriverSettings(_params.DriverSettings());
            // Open returns 0 on success; any other value is an error code.
            int opened  = _iBACnetDriver.Open((JALBERIO.FxCommProBACnet.Driver.ConnectionType)_params.ConnectionType);
            if (opened != 0)
            {
               
                string msg = string.Empty;
                try
                {
                    // Casting an int to an enum never fails, even for an undefined value; ToString
                    // then gives the member name, or the plain digits when no member matches.
                    msg = ((BacNetStandardError)opened).ToString();
                }
                catch (Exception e)
                {
                    System.Diagnostics.Debug.WriteLine(e.Message);
                    msg = "ConnectionManager::Connect() Error Opening BACnet Stack";
                }
                throw new FxConnectionException(msg);
            }
            else
            {
                if (ConnectionStatusChangeEvent != null)
                {
                    // Only reached when opened is 0, so the event always reports connected here.
                    ConnectionEventArgs args = new ConnectionEventArgs((opened == 0 ? true : false), _params, OperationStatus.eSuccess);
                    ConnectionStatusChangeEvent(this, args);
                }
            }
        }

        public void Close()
        {
            if (_pollingManager != null)
            {
                 // Polling stops first so no new poll requests are queued while the loop below
                 // drains the worker.
                 _pollingManager.StopPolling();
            }
            // Repeats until the worker reports nothing pending: each pass clears the queue and
            // cancels any request still running.
            while (_worker.HasRequestsPending)
            {
                _worker.ClearQueue();

                if (_worker.IsBusy)
                {
                    _worker.Cancel();
                }
            }

            // The driver is closed only after the worker has no pending requests, so no queued
            // request reaches a closed stack.
            _iBACnetDriver.Close();

            if (ConnectionStatusChangeEvent != null)
            {
                // Reports disconnected with eSuccess whenever Close gets this far.
                ConnectionEventArgs args = new ConnectionEventArgs(false, _params, OperationStatus.eSuccess);
                ConnectionStatusChangeEvent(this, args);
            }            
        }

        public bool IsConnected()
        {
            return _iBACnetDriver.IsOpened();     
        }

        /// <summary>
        /// Sends one ICMP echo and returns true only on an IPStatus.Success reply; a timeout or
        /// unreachable host gives false. Ping.Send can throw for a null or unresolvable address.
        /// </summary>
        public bool Ping(string ipAddress)
        {            
            Ping pingSender = new Ping();
            PingOptions options = new PingOptions();

            string sendingData = "Look for Router";
            byte[] buffer = System.Text.Encoding.ASCII.GetBytes(sendingData);

            // Timeout is in milliseconds.
            int timeout = 120;
            PingReply reply = pingSender.Send(ipAddress, timeout, buffer, options);
            if(reply.Status == IPStatus.Success)
            {
                return true;
            }
            return false;
        }
        public IList<IEthernetNetworkInterface> GetInstalledEthernetNetworkInterface()
        {
            return NetworkInterfaceManager.GetInstalledEthernetNetworkInterface();
        }

        private void _parameterChanged(object sender, EventArgs e)
        {
        }
    }
    #region IConnectionsetting Implementations
    /// <summary>
    /// Only the connection type is held locally; every other property reads and writes the wrapped
    /// driver settings.
    /// </summary>
    [Serializable]
    public class ConnectionParameters : IConnectionParameters, IEngineParameters
    {
        private IBACnetDriverSettings _driverSettings;
        public event EventHandler<EventArgs> ParameterChanged;
        /// <summary>
        /// The property setters don't call this, so ParameterChanged fires only when a caller
        /// invokes it.
        /// </summary>
        public void FireParameterChanged(object sender)
        {
            if (ParameterChanged != null)
            {
                ParameterChanged(sender, new EventArgs());
            }
        }

        /// <summary>
        /// A new instance, including a clone, starts as an IP connection.
        /// </summary>
        private ConnectionType _connectionType = ConnectionType.IPConnection;
        public ConnectionParameters(IBACnetDriverSettings driverSettings)
        {
            _driverSettings = driverSettings;
        }
        public ConnectionType ConnectionType
        {
            get { return _connectionType;   }
            set { _connectionType = value; }
        }

        public string IPAddress
        {
            get
            {
                return _driverSettings.IPSettings.IPAddress;
            }
            set
            {
                _driverSettings.IPSettings.IPAddress = value;               
            }
        }
        public string IPSubNet
        {
            get
            {
                return _driverSettings.IPSettings.IPSubNet;
            }
            set
            {               
                _driverSettings.IPSettings.IPSubNet = value;               
            }
        }
        public int UDPPort
        {
            get
            {
                return _driverSettings.IPSettings.UDPPort;
            }
            set
            {
                _driverSettings.IPSettings.UDPPort=  value;                
            }
        }

        public int ConfirmRequestTimeout
        {
            get
            {
                return _driverSettings.GeneralSettings.ConfirmRequestTimeout;
            }
            set
            {
                _driverSettings.GeneralSettings.ConfirmRequestTimeout = value;
            }
        }
        public int Nretry
        {
            get
            {
                return _driverSettings.GeneralSettings.Nretry;
            }
            set
            {
                _driverSettings.GeneralSettings.Nretry = value;
            }
        }
        public int BACnetPeerInstance
        {
            get
            {
                // Exposed as BACnetPeerInstance but stored as the settings' OurInstance.
                return _driverSettings.GeneralSettings.OurInstance;
            }
            set
            {
                _driverSettings.GeneralSettings.OurInstance = value;
            }
        }
        
        public IConnectionParameters Clone()
        {
            // The settings must implement ICloneable or this cast throws InvalidCastException. The
            // clone's connection type reverts to IPConnection, and ParameterChanged subscribers
            // are not carried over.
            IBACnetDriverSettings settings = (IBACnetDriverSettings)(((ICloneable)_driverSettings).Clone());
            IConnectionParameters parms = new ConnectionParameters(settings);

            return parms;
        }
        
        /// <summary>
        /// Only the IP address, UDP port and subnet are copied; timeout, retry count, instance and
        /// connection type stay unchanged.
        /// </summary>
        public void CopyFrom(IConnectionParameters parms)
        {
            IPAddress = parms.IPAddress;
            UDPPort = parms.UDPPort;
            IPSubNet = parms.IPSubNet;            
        }
        
        /// <summary>
        /// Internal accessor Connect uses to hand the settings object back to the driver.
        /// </summary>
        internal IBACnetDriverSettings DriverSettings()
        {
            return _driverSettings;
        }
    }
#endregion
#pragma warning restore 1591
}
#endregion
