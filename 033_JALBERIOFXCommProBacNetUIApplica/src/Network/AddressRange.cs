/*
 * Holds a pair of integer addresses given at construction, plus a separate single address, each
 * readable and writable through its own property.
 */
using System.Windows.Forms;

namespace JALBERIO.FXCommProBacNet.UI.Application.Network
{
    public class AddressRange
    {
        //Constructors
        public AddressRange(int AddrFrom, int AddrTo)
        {
            // Both values are stored as given, with no check that AddrFrom is not above AddrTo.
            _startAddr = AddrFrom;
            _stopAddr = AddrTo;
        }

        //Properties
        private int _startAddr;
        private int _stopAddr;
        /// <summary>
        /// The constructor does not set this, so it stays 0 until singleAddress is assigned.
        /// </summary>
        private int _singleAddr;

        public int startAddress
        {
            get { return _startAddr; }
            set { _startAddr = value; }
        }

        public int stopAddress
        {
            get { return _stopAddr; }
            set { _stopAddr = value; }
        }

        public int singleAddress
        {
            get { return _singleAddr; }
            set { _singleAddr = value; }
        }

    }
}
