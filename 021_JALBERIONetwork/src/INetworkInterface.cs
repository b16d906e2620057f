#region csUsing

using System;

#endregion

namespace JALBERIO.Network
{
    /// <summary>
    /// Base interface for all network interfaces
    /// </summary>
    public interface INetworkInterface : IDisposable
    {
        #region Methods

        /// <summary>
        /// Opens the specified network device and prepares it to accept network traffic.
        /// </summary>
        /// <param name="interfaceName">the name of the network interface to be opened</param>
        /// <param name="mode">a combination of flags depending on the specific implementation</param>
        /// <returns> a boolean indicating if the operation has succeeded or not.
        /// Refer to derived classes for specific values.</returns>
        /// 
        bool OpenNetwork(string interfaceName, int mode);

        /// <summary>
        /// Closes the network device.
        /// </summary>
        /// <returns> a boolean indicating if the operation has succeeded or not.
        /// </returns>
        /// 
        bool CloseNetwork();

        /// <summary>
        /// Sets the logical address of the network interface.
        /// </summary>
        /// <param name="address">the address to be set</param>
        /// <returns> a boolean indicating if the operation has succeeded or not.
        /// </returns>
        /// 
        bool SetLogicalAddress(string address);

        /// <summary>
        /// Returns an array containing all the names of the devices suitable for 
        /// the received network operations.
        /// </summary>
        /// <returns> an array of strings with the names of the network devices available.
        /// </returns>
        /// 
        string[] AvailableNetworkInterfaces
        {
            get;
        }


        /// <summary>
        /// Raised for each device found while scanning, and passes the device that was found.
        /// </summary>
        event NetworkDeviceFoundListener NetworkDeviceFound;
        /// <summary>
        /// Removes a device from the list of discovered devices
        /// </summary>
        /// <param name="device">the device to be removed</param>
        /// <returns>TRUE iff the operation has succeeded</returns>
        bool RemoveDevice(INetworkDevice device);

        /// <summary>
        /// Returns the list of the devices discovered by scanning the network
        /// </summary>
        INetworkDevice[] DevicesDiscovered
        {
            get;
        }
        #endregion

        /// <summary>
        /// Loads a discovered device's details; returns whether this succeeded.
        /// </summary>
        bool ExploreDevice(INetworkDevice dev);

        IValueProvider dataProvider
        {
            get;
        }
    }
}
