using JALBERIO.Network.LON;

namespace JALBERIO.PlugIns.LON.FXPlugIn
{
    #region Generic delegates
    /// <summary>
    /// This delegate is used to deal with the generic situation of comparing a
    /// condition that is satisfied or not for a network device.
    /// </summary>
    /// <param name="device"></param>
    /// <returns></returns>
    public delegate bool CheckConditionOnDeviceFromNetwork(ILonNetworkDevice device);
    #endregion

}
