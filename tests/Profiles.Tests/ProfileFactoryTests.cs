/*
 * Checks two things. The profile factory, resolved as a plug-in, builds network items that a
 * network profile files by kind. A NetworkProfile keeps its protocol profiles in a particular way
 * and copies itself on Clone. Types come from the Type helper, which points DBConnections at the
 * Data folder beside the test assembly before each build.
 */
using System;
using System.IO;
using System.Linq;
using JALBERIO.Common;
using JALBERIO.Common.Items;
using JALBERIO.Common.Network;
using JALBERIO.Common.Types;
using JALBERIO.FX.Common;
using JALBERIO.FX.Profiles;
using Xunit;

namespace Profiles.Tests
{
    public class ProfileFactoryTests
    {
        /// <summary>
        /// Re-creates the DBConnections instance on each call, then TypeBuilder builds the type
        /// with the given id.
        /// </summary>
        static IType Type(string id)
        {
            DBConnections.CreateInstance(Path.Combine(Path.GetDirectoryName(typeof(ProfileFactoryTests).Assembly.Location), "Data"));
            return TypeBuilder.GetInstance().Build(id);
        }

        /// <summary>
        /// The application builders fetch the profile factory as a plug-in and fill a network
        /// profile with what it creates.
        /// </summary>
        [Fact]
        public void PlugInFactoryCreatesNetworkItemsThatTheProfileKeepsByKind()
        {
            IProfileFactory factory = FactoryRepository.GetFactory<IProfileFactory>();
            Assert.Equal("JALBERIO.FX.Profiles.ProfileFactory", factory.GetType().FullName);

            INetworkProfile profile = factory.CreateNetworkProfile();
            INetworkItem setpoint = factory.CreateNetworkItem(eStorageType.Permanent, "nciSetpoint", Type("105"), eDirection.Input);
            INetworkItem temp = factory.CreateNetworkItem(eStorageType.Volatile, "nvoTemp", Type("105"), eDirection.Output);
            INetworkItem flow = factory.CreateNetworkItem(eStorageType.Permanent, "nciFlow", Type("15"), eDirection.Input);
            INetworkItem occ = factory.CreateNetworkItem(eStorageType.Volatile, "nviOcc", Type("109"), eDirection.Input);
            foreach (INetworkItem item in new[] { setpoint, temp, flow, occ })
                profile.AddItem(item);

            // Volatile items are listed before permanent ones, and each kind keeps the order in
            // which its items were added.
            Assert.Equal(new[] { "nvoTemp", "nviOcc", "nciSetpoint", "nciFlow" }, profile.NetworkItems.Select(i => i.Name));
            // Indexes count from 0 within each kind: nvoTemp 0 and nviOcc 1, then nciSetpoint 0
            // and nciFlow 1.
            Assert.Equal(new[] { 0, 1, 0, 1 }, profile.NetworkItems.Select(i => i.Index));
            Assert.Equal(new[] { eItemCategory.SE_CP, eItemCategory.NetworkVolatile }, new[] { setpoint.ItemCategory, temp.ItemCategory });

            // A volatile item hides a permanent one with the same key.
            setpoint.Key = "P1";
            occ.Key = "P1";
            Assert.Same(occ, profile.RetrieveItem("P1"));
            // Removing by key drops the volatile item; after that, the permanent item with the
            // same key is found.
            profile.RemoveItem("P1");
            Assert.Same(setpoint, profile.RetrieveItem("P1"));

            // A permanent item created as an output is refused with an exception.
            Assert.ThrowsAny<Exception>(() => factory.CreateNetworkItem(eStorageType.Permanent, "nciOut", Type("105"), eDirection.Output));
        }

        [Serializable]
        class ProtocolProfile : IProtocolProfile
        {
            public eProtocolProfiles Type { get; set; }
        }

        [Fact]
        public void NetworkProfileFilesProtocolProfilesByKindAndClonesItsItems()
        {
            NetworkProfile profile = new NetworkProfile("AHU", "");
            NetworkCP setpoint = new NetworkCP("nciSetpoint", Type("105"), Type("105").CreateValue("21.5"));
            setpoint.ResetToDefault();
            profile.AddItem(setpoint);

            // Assigning ProtocolProfile keeps only that profile, filed as BACnet unless it is LON or N2FX.
            ProtocolProfile n2 = new ProtocolProfile { Type = eProtocolProfiles.N2Open };
            // After the assignment, the flag reads BACnet. SetProtocolProfile(n2) adds N2Open,
            // giving BACnet | N2Open. Removing BACnet then leaves n2 under N2Open and nothing
            // under BACnet.
            profile.ProtocolProfile = n2;
            Assert.Equal(eProtocolProfiles.BACnet, profile.UsedProtocolsFlag);
            profile.SetProtocolProfile(n2);
            Assert.Equal(eProtocolProfiles.BACnet | eProtocolProfiles.N2Open, profile.UsedProtocolsFlag);
            profile.RemoveProtocolProfile(eProtocolProfiles.BACnet);
            Assert.Same(n2, profile.GetProtocolProfile(eProtocolProfiles.N2Open));
            Assert.Null(profile.GetProtocolProfile(eProtocolProfiles.BACnet));

            // The clone holds its own CP objects with the same values, and its protocol flag is
            // N2Open alone.
            NetworkProfile copy = (NetworkProfile)profile.Clone();
            Assert.NotSame(setpoint, copy.CPs[0]);
            Assert.Equal("21.5", copy.CPs[0].Value.ToString());
            Assert.Equal(eProtocolProfiles.N2Open, copy.UsedProtocolsFlag);
        }
    }
}
