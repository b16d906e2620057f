using JALBERIO.FX.Profiles.BACnet.Interfaces;

namespace JALBERIO.FX.UI.BACnet
{
    /// <summary>
    /// A delegate that is implemented by all the methods that handle the HasFatherObject event, that is raised to verify if an individual object or a group of objects can be removed from their current container.
    /// </summary>
    public delegate bool HasFatherObject(IFXBACnetObject fxBacObj);
}
