using JALBERIO.FX.Profiles.BACnet.Interfaces;

namespace JALBERIO.FX.UI.BACnet
{
    /// <summary>
    /// A delegate that is implemented by all the methods that handle the RemoveObject event, that is raised when an individual object or a group of objects must removed from their current container.
    /// </summary>
    public delegate bool RemoveObject(IFXBACnetObject fxBacObj);
}
