/*
 * A service here is only a list of properties, created empty and replaceable through the setter.
 * Utils.SortByCDB_Position orders such a list by each property's CDB_Position.
 */
using System.Collections.Generic;
using JALBERIO.FX.Compilers.BACnet.Interfaces;

namespace JALBERIO.FX.Compilers.BACnet
{
    public class BACnetCompilerService : IBACnetCompilerService
    {
        private List<IBACnetCompilerProp> _ServiceProperties;

        public BACnetCompilerService()
        {
            _ServiceProperties = new List<IBACnetCompilerProp>();
        }

        public System.Collections.Generic.List<IBACnetCompilerProp> Properties
        {
            get
            {
                return _ServiceProperties;
            }
            set
            {
                _ServiceProperties = value;
            }
        }
    }
}
