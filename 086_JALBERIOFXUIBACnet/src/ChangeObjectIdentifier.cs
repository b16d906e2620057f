using System;
using JALBERIO.FX.Profiles.BACnet.Interfaces;

namespace JALBERIO.FX.UI.BACnet
{
    /// <summary>
    /// A delegate that is implemented by all the methods that handle the ChangeObjectIdentifier event, that is raised when a user wants change object identifier of object.
    /// </summary>
    /// <param name="id"> The object identifier to set</param>
    /// <param name="fxBacObj">Object to change</param>
    public delegate bool ChangeObjectIdentifier(int id , IFXBACnetObject fxBacObj);
}
