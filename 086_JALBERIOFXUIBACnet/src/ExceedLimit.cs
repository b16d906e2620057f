using JALBERIO.BACnet.Core;

namespace JALBERIO.FX.UI.BACnet
{
    /// <summary>
    /// A delegate that is implemented by all the methods that handle the ExceedLimit event, that is raised when a user wants add a ui Bacnet object
    /// This method checks if the number of UIBacnet objects of the same type is less to the maximum suported by the controller.
    /// </summary>    
    public delegate bool ExceedLimit(eBACnetObjectTypes type);
}
