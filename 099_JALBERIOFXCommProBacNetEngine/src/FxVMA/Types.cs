using JALBERIO.FXCommProBacNet.Engine.ObjectModel;

namespace JALBERIO.FXCommProBacNet.Engine.FxVMA
{
    /// <summary>
    /// Resolves a controller from an address string; may return null if none matches.
    /// </summary>
    public delegate IController DeviceProviderCallBack(string addr);
}
