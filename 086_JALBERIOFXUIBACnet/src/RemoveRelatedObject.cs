using JALBERIO.FX.Profiles.BACnet.Interfaces;

namespace JALBERIO.FX.UI.BACnet
{
    /// <summary>
    /// A delegate that is implemented by all the methods that handle the RemoveRelatedObject event, that is raised when object removed must have related objects
    /// </summary>
    public delegate void RemoveRelatedObject(IFXBACnetObject fxBacObj);
}
