/*
 * Extends the engine-based network interface with a working device, which is created when
 * OpenNetwork succeeds and pointed at a device through its neuronID. RemoveDevice clears that
 * pointer when it names the removed device, and CloseNetwork and Dispose dispose the working
 * device. These members hide the base ones with new, so they run only when called through a
 * NetworkManager reference or an interface mapped to them.
 */
using System;
using JALBERIO.Network;
using JALBERIO.Network.LON.LoomWrapper;
using JALBERIO.Network.LON;
namespace CommGalvoZoExpress
{
  public class NetworkManager : EngineBasedLoomNetworkInterface, ILonNetworkInterfaceEngineEx
  {
    #region Members
      private EngineBasedLoomNetworkDevice _workingDevice;
    #endregion

    #region Constructor
    public NetworkManager(string name)
      :base(name)
    {
    }
    #endregion

    #region Public methods
    /// <summary>
    /// Returns false before OpenNetwork has succeeded, because no working device exists until then.
    /// </summary>
    public bool ChangeWorkingDevice(string neuronID)
    {
      if (_workingDevice != null)
      {
        _workingDevice.neuronID = neuronID;
        return true;
      }
      return false;
    }
    #endregion

    #region Public properties
    public ILonNetworkDeviceEngine workingDevice
    {
      get
      {
        return _workingDevice;
      }
    }
    #endregion

    #region IDispose overrides
    public new void Dispose()
    {
      if (_workingDevice != null)
        _workingDevice.Dispose();
      base.Dispose();
    }
    #endregion

    #region Public overrided methods
    public new bool RemoveDevice(INetworkDevice device)
    {
      if (_workingDevice != null && _workingDevice.neuronID != null && _workingDevice.neuronID.Equals(device.PhysicalAddress) == true)
      {
        _workingDevice.neuronID = null;
      }
      return base.RemoveDevice(device);
    }
    public new bool OpenNetwork(string interfaceName, int dbOpenMode)
    {
      bool bOpened = base.OpenNetwork(interfaceName, dbOpenMode);
      if (bOpened == true)
      {
        _workingDevice = new EngineBasedLoomNetworkDevice("mainGUI");
        // Lets the working device switch between devices when its neuronID changes.
        _workingDevice.AllowJumpingOnDifferentDevice = true;
      }
      return bOpened;
    }
    public new bool CloseNetwork()
    {
      if (_workingDevice != null)
        _workingDevice.Dispose();
      return base.CloseNetwork();
    }
    #endregion
  }
}
