/*
 * Subclasses override MakeDriver to build and return an IBACnetDriver.
 */
namespace JALBERIO.FxCommProBACnet.Driver
{
    public abstract class IBACnetDriverMaker
    {
        public abstract IBACnetDriver MakeDriver(); 
    }
}
