using System.Collections.Generic;
using JALBERIO.BACnet.Core;

namespace JALBERIO.FXCommProBacNet.Engine.ObjectModel
{
    /// <summary>
    /// Maps each property of an object to its identifier, so properties are found by
    /// eBACnetPropertyIdentifier.
    /// </summary>
    class BacnetPropertyRelationshipMaker
    {
        public static Dictionary<eBACnetPropertyIdentifier, BACnetProperty> make(IEnumerable<BACnetProperty> properties)
        {
            Dictionary<eBACnetPropertyIdentifier, BACnetProperty> map = new Dictionary<eBACnetPropertyIdentifier, BACnetProperty>();
            foreach (BACnetProperty prop in properties)
            {
                map[(eBACnetPropertyIdentifier)prop.BACnetPropertyIdentifier] = prop;
            }
            return map;
        }
    }
}
