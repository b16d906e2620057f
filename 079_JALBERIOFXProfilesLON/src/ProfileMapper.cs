/*
 * Sorts a list of network items against a LON profile into items of unsupported type and items not
 * on the network. The constructor does all the work once: it indexes the profile's NV and CP items
 * by their network item key, then classifies each input item. The methods and properties only read
 * the two resulting lists, which are not refreshed if the profile changes later.
 */
using System;
using System.Collections.Generic;
using JALBERIO.Common.Items;
using JALBERIO.Common.Network.LON;

namespace JALBERIO.FX.Profiles.LON
{
    public class ProfileMapper
    {
        private List<INetworkItem> _notOnTheNetworkItems;
        private List<INetworkItem> _notSupportedItems;

        public ProfileMapper(ILONProfile oLONProfile, List<INetworkItem> netItems)
        {
            Dictionary<string, ILONNetworkItem> profileNetItems = new Dictionary<string, ILONNetworkItem>();
            _notOnTheNetworkItems = new List<INetworkItem>();
            _notSupportedItems = new List<INetworkItem>();

            // Keys must be unique across NVItems and CPItems together, since Dictionary.Add throws
            // ArgumentException on a repeat; profile items without a NetworkItem are skipped.
            foreach (ILONNetworkItem item in oLONProfile.NVItems)
            {
                if (item.NetworkItem != null)
                    profileNetItems.Add(item.NetworkItem.Key, item);
            }
            foreach (ILONNetworkItem item in oLONProfile.CPItems)
            {
                if (item.NetworkItem != null)
                    profileNetItems.Add(item.NetworkItem.Key, item);
            }

            foreach (INetworkItem netItem in netItems)
            {
                bool addToNotSupported = false;
                bool addToNotOnTheNetwork = false;

                // With no profile entry, a type NumericID of 300 makes the item unsupported, while
                // 255 or less makes it not on the network; a profile entry whose OnTheNetwork is
                // false also means not on the network, and each item lands in at most one list.
                if (!profileNetItems.ContainsKey(netItem.Key))
                {
                    if (netItem.Type.NumericID > 255)
                        addToNotSupported = true;
                    else
                        addToNotOnTheNetwork = true;
                }
                    
                else
                {
                    if (!profileNetItems[netItem.Key].OnTheNetwork)
                        addToNotOnTheNetwork = true;
                }

                if (addToNotSupported)
                    _notSupportedItems.Add(netItem);
                else if (addToNotOnTheNetwork)
                    _notOnTheNetworkItems.Add(netItem);
            }
        }

        /// <summary>
        /// Unsupported items are not counted here, so this is also true for an empty input list.
        /// </summary>
        public bool AreAllOnTheNetwork()
        {
            return (_notOnTheNetworkItems.Count == 0);
        }

        public bool ContainsNotSupportedItems()
        {
            return (_notSupportedItems.Count > 0);
        }

        /// <summary>
        /// Hands out the live list, so a caller's changes alter what the two methods report.
        /// </summary>
        public List<INetworkItem> NotSupportedTypes
        {
            get
            {
                return _notSupportedItems;
            }
        }

        public List<INetworkItem> NotOnTheNetworkItems
        {
            get
            {
                return _notOnTheNetworkItems;
            }
        }
    }
}
