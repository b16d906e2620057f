using JALBERIO.FX.Profiles.BACnet.Interfaces;

namespace JALBERIO.FX.UI.BACnet
{
    /// <summary>
    /// A delegate that is implemented by all the methods that handle the RenameObject event, that is raised when a user wants rename a UI Bacnet object
    /// </summary>
    /// <param name="name">the new name of the UIBBacnetObject</param>
    /// <param name="fxBacObj">The object to rename</param>
    public delegate bool RenameObject(string name, IFXBACnetObject fxBacObj);
}
