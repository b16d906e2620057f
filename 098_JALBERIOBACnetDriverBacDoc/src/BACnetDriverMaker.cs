/*
 * Factory that creates a new BACnetDriver on each call; each driver loads its own settings from
 * the INI file when it is constructed.
 */
using JALBERIO.FxCommProBACnet.Driver;

namespace JALBERIO.BACnet.Driver.BacDoc
{
    /// <summary>
    /// BacDoc driver object maker
    /// </summary>
    public class BACnetDriverMaker : JALBERIO.FxCommProBACnet.Driver.IBACnetDriverMaker 
    {
        public override IBACnetDriver MakeDriver()
        {
            return new BACnetDriver();
        }
    }
}
