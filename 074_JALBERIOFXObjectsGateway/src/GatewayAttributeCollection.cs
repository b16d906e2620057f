/*
 * Holds GatewayAttribute objects in an ordered, index-addressable list.
 */
namespace JALBERIO.FX.Objects.Gateway
{
    public class GatewayAttributeCollection : System.Collections.ObjectModel.Collection<GatewayAttribute>
    {
        public GatewayAttributeCollection()
        { }
    }
}
