/*
 * Holds a named network profile's items and the protocol-specific profiles attached to it, keyed
 * by protocol in one dictionary. Items are exposed as a single read-only list built from the
 * inherited volatile and permanent lists. The ProtocolProfile setter replaces the whole map with
 * one entry, while SetProtocolProfile and RemoveProtocolProfile edit single entries.
 * UsedProtocolsFlag and GetProtocolProfile read whatever the map holds at that moment.
 */
using System;
using System.Collections.Generic;
using JALBERIO.Common.Network;
using JALBERIO.Common.Items;
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Common.Application;
using JALBERIO.Common.Network.N2;
using JALBERIO.Common.Network.LON;
using JALBERIO.Common.Network.BACnet;

namespace JALBERIO.FX.Profiles
{
    [Serializable]
    public class NetworkProfile : Profile<INetworkItem>, INetworkProfile
    {
        #region Private members
        private Dictionary<eProtocolProfiles, IProtocolProfile> m_ProtocolProfilesMap;
        private IProtocolProfile m_ProtocolProfile;
        #endregion

        #region Constructor
        public NetworkProfile()
            : this("", "")
        {
        }

        public NetworkProfile(string name, string description)
            : base(name, description)
        {
            this.m_ProtocolProfilesMap = new Dictionary<eProtocolProfiles, IProtocolProfile>();
        }
        #endregion

        #region INetworkProfile Members

        /// <summary>
        /// A new list is built on every read, with volatile items first and then permanent ones.
        /// Later changes to either inherited list therefore do not show up in a list already
        /// returned.
        /// </summary>
        public JALBERIO.Utilities.Collections.Generics.IReadOnlyList<INetworkItem> NetworkItems
        {
            get
            {
                List<INetworkItem> tmpList = new List<INetworkItem>();
                tmpList.AddRange(this.m_volatileList);
                tmpList.AddRange(this.m_permanentList);
                return new ReadOnlyList<INetworkItem>(tmpList);
            }
        }

        public IProtocolProfile ProtocolProfile
        {
            get
            {
                return this.m_ProtocolProfile;
            }
            // Setting this discards every protocol entry and stores the value under a key chosen
            // by its runtime type, not by its Type property. A LON profile goes under LON, an N2
            // profile under N2Open, and anything else, null included, under BACnet.
            set
            {
                this.m_ProtocolProfile = value;
                this.m_ProtocolProfilesMap.Clear();
                if (value is ILONProfile)
                {
                    this.m_ProtocolProfilesMap.Add(eProtocolProfiles.LON, value);
                }
                else if (value is IN2FXProfile)
                {
                    this.m_ProtocolProfilesMap.Add(eProtocolProfiles.N2Open, value);
                }
                else
                {
                    this.m_ProtocolProfilesMap.Add(eProtocolProfiles.BACnet, value);
                }
            }
        }

        public Dictionary<eProtocolProfiles, IProtocolProfile> ProtocolProfiles
        {
            get { return this.m_ProtocolProfilesMap; }
        }

        /// <summary>
        /// Builds the flag set from the keys present, one bit per protocol. For example, a map with
        /// LON and BACnet entries yields LON | BACnet, and an empty map yields None.
        /// </summary>
        public eProtocolProfiles UsedProtocolsFlag
        {
            get
            {
                eProtocolProfiles usedProtocols = eProtocolProfiles.None;
                if (this.m_ProtocolProfilesMap.ContainsKey(eProtocolProfiles.N2Open))
                {
                    usedProtocols |= eProtocolProfiles.N2Open;
                }
                if (this.m_ProtocolProfilesMap.ContainsKey(eProtocolProfiles.LON))
                {
                    usedProtocols |= eProtocolProfiles.LON;
                }
                if (this.m_ProtocolProfilesMap.ContainsKey(eProtocolProfiles.BACnet))
                {
                    usedProtocols |= eProtocolProfiles.BACnet;
                }

                return usedProtocols;
            }
        }

        /// <summary>
        /// Returns null when no profile is stored for the protocol, because TryGetValue leaves the
        /// out value at its default.
        /// </summary>
        public IProtocolProfile GetProtocolProfile(eProtocolProfiles eProtocolType)
        {
            IProtocolProfile oProtocolProfile = null;
            this.m_ProtocolProfilesMap.TryGetValue(eProtocolType, out oProtocolProfile);
            return oProtocolProfile;
        }

        /// <summary>
        /// Removing an absent protocol does nothing. The ProtocolProfile property is not reset, so
        /// it can still return a profile removed here.
        /// </summary>
        public void RemoveProtocolProfile(eProtocolProfiles eProtocolType)
        {
            if (this.m_ProtocolProfilesMap.ContainsKey(eProtocolType))
            {
                this.m_ProtocolProfilesMap.Remove(eProtocolType);
            }
        }

        /// <summary>
        /// Adds or replaces the entry under the profile's own Type, leaving other protocols in
        /// place and the ProtocolProfile property unchanged. A null argument fails when its Type is
        /// read.
        /// </summary>
        public void SetProtocolProfile(IProtocolProfile oProtocolProfile)
        {
            eProtocolProfiles eProtocolType = oProtocolProfile.Type;
            if (!m_ProtocolProfilesMap.ContainsKey(eProtocolType))
            {
                m_ProtocolProfilesMap.Add(eProtocolType, oProtocolProfile);
            }
            else
            {
                m_ProtocolProfilesMap[eProtocolType] = oProtocolProfile;
            }
        }
        #endregion
    }
}
