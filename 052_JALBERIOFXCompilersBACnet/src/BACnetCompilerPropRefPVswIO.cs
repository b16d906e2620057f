using JALBERIO.FX.Compilers.BACnet.Interfaces;

namespace JALBERIO.FX.Compilers.BACnet
{
    /// <summary>
    /// Reference to a present value that adds one extra bits byte, so the slot is 3 bytes: 2 bytes
    /// of reference plus 1.
    /// </summary>
    public class BACnetCompilerPropRefPVswIO : BACnetCompilerPropRef, IBACnetCompilerPropRefPVswIO
    {
        /// <summary>
        /// Sempre fa 3 Bytes de value only
        /// </summary>
        private const int LENGTH_BACnetCompilerPropRefPVswIO = 3;

        private bool _IsCommandable; // Si es true vol dir que aquet linked property és commandable, aleshores el setValue del PresentValue APP tambe s'ha de cridar.


        public BACnetCompilerPropRefPVswIO(ushort CDB_OrderingPosition, string Reference, byte Factor, bool IsCommandable) :
            base(CDB_OrderingPosition, LENGTH_BACnetCompilerPropRefPVswIO, Reference, Factor)
        {
            _IsCommandable = IsCommandable;

            // Integer division, so an odd hex length rounds down. For example, "1A2B" gives 2 + 1
            // = 3 and passes.
            int n = (this.PropertyValue.Length / 2) + 1; // +1 per el byte del Bits
            if (n != LENGTH_BACnetCompilerPropRefPVswIO)
            {
                throw new BACnetCompilerInfoException(eBACnetCompilerInfoError.ErrorCreatingRef);
            }
        }

        public bool IsCommandable
        {
            get
            {
                return _IsCommandable;
            }
        }
    }
}
