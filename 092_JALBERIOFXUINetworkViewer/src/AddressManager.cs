/*
 * Assigns and checks numeric addresses for network items, keeping them unique and inside the
 * inclusive range K_MIN_ADDRESS to K_MAX_ADDRESS (3 to 255). CheckAddress tests whether an address
 * is unused, GetNextFreeAddress proposes the lowest unused one, and MakeAddressesConsistent
 * repairs a whole list in place. The public methods feed a dictionary keyed by address into
 * pGetNextFreeAddress, which scans the range upward and returns -1 once all 253 addresses are
 * taken.
 */
using System.Collections.Generic;

namespace JALBERIO.FX.UI.NetworkViewer
{
    public class AddressManager
    {
        #region Constants

        public const int K_MIN_ADDRESS = 3;

        public const int K_MAX_ADDRESS = 255;

        #endregion

        #region public functions

        /// <summary>
        /// Returns true when no item in the list has nAddress, so an empty list always gives true;
        /// the range is not checked here.
        /// </summary>
        public bool CheckAddress(List<NetworkViewItem> oNetworkViewItems, int nAddress)
        {
            foreach (NetworkViewItem oNetworkViewItem in oNetworkViewItems)
            {
                if (oNetworkViewItem.N2Address == nAddress)
                {
                    return false;
                }
            }
            return true;
        }

        /// <summary>
        /// The first item seen with a valid address keeps it, and later duplicates or out-of-range
        /// items are given new addresses in list order. For example, addresses 3, 3, 300 become 3,
        /// 4, 5. Returns only the changed items, or null when nothing changed.
        /// </summary>
        public List<NetworkViewItem> MakeAddressesConsistent(List<NetworkViewItem> oNetworkViewItems)
        {
            Dictionary<int, NetworkViewItem> oAddressDictionary = new Dictionary<int, NetworkViewItem>();
            List<NetworkViewItem> oChangedNetworkViewItems = null;

            foreach (NetworkViewItem oNetworkViewItem in oNetworkViewItems)
            {
                if (!oAddressDictionary.ContainsKey(oNetworkViewItem.N2Address) &&
                    !pAddressIsOutOfRange(oNetworkViewItem.N2Address))
                {
                    oAddressDictionary.Add(oNetworkViewItem.N2Address, oNetworkViewItem);
                }
                else
                {
                    if (oChangedNetworkViewItems == null) oChangedNetworkViewItems = new List<NetworkViewItem>();
                    oChangedNetworkViewItems.Add(oNetworkViewItem);
                }
            }
            if (oChangedNetworkViewItems != null)
            {
                foreach (NetworkViewItem oNetworkViewItem in oChangedNetworkViewItems)
                {
                    oNetworkViewItem.N2Address = pGetNextFreeAddress(oAddressDictionary);
                    // Recording the new address makes the next changed item get a different one.
                    oAddressDictionary.Add(oNetworkViewItem.N2Address, oNetworkViewItem);
                }
            }
            return oChangedNetworkViewItems;
        }

        public int GetNextFreeAddress(List<NetworkViewItem> oNetworkViewItems)
        {
            Dictionary<int, NetworkViewItem> oAddressDictionary = new Dictionary<int, NetworkViewItem>();

            if (oNetworkViewItems != null)
            {
                foreach (NetworkViewItem oNetworkViewItem in oNetworkViewItems)
                {
                    oAddressDictionary.Add(oNetworkViewItem.N2Address, oNetworkViewItem);
                }
                return pGetNextFreeAddress(oAddressDictionary);
            }
            else return K_MIN_ADDRESS;
        }

        #endregion

        #region private functions

        /// <summary>
        /// The scan ignores dictionary keys outside the range, so an address such as 0 or 300 never
        /// blocks a slot.
        /// </summary>
        private int pGetNextFreeAddress(Dictionary<int, NetworkViewItem> oAddressDictionary)
        {
            for (int nAddr = K_MIN_ADDRESS; nAddr <= K_MAX_ADDRESS; nAddr++)
            {
                if (!oAddressDictionary.ContainsKey(nAddr)) return nAddr;
            }
            return -1;
        }

        private bool pAddressIsOutOfRange(int nAddress)
        {
            // Both bounds are inclusive, so 3 and 255 are valid.
            return nAddress > K_MAX_ADDRESS || nAddress < K_MIN_ADDRESS; 
        }

        #endregion
    }
}
