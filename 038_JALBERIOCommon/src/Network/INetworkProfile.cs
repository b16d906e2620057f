/*
 * Network profile holding network items and protocol profiles keyed by eProtocolProfiles;
 * SetProtocolProfile takes the profile itself, whose Type property carries that key. Cloneable
 * through ICloneable.
 */
using System;

using JALBERIO.Common.Items;
using JALBERIO.Common.Application;
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.Common.Network
{
    public interface INetworkProfile : IProfile<INetworkItem>, ICloneable
    {
        IReadOnlyList<INetworkItem> NetworkItems 
        { get; }

        /// <summary>
        /// eProtocolProfiles is a Flags enum, so N2Open and LON in use together read as 0x03.
        /// </summary>
        eProtocolProfiles UsedProtocolsFlag
        { get; }

        void SetProtocolProfile(IProtocolProfile oProtocolProfile);

        void RemoveProtocolProfile(eProtocolProfiles eProtocolType);

        IProtocolProfile GetProtocolProfile(eProtocolProfiles eProtocolType);
    }
}
