/*
 * Builds an application's network profile from the connected NVs and CPs of a profile, skipping
 * unconnected ones. The FX item for each one is fetched from the shared ItemsDictionary by its
 * extended key. All NVs are added before any CP. An output NV whose linked source is another
 * network variable is wired to that source, replacing the source's previous targets.
 */
using JalberioDBFaces;
using JALBERIO.FX.Profiles;

namespace JALBERIO.FX.Interop.Builders
{
    public class AppProfileBuilder
    {
        public static NetworkProfile Build(JalberioDBFaces.IProfile oVbProfile, ItemsDictionary oItemsDictionary)
        {
            string sSrc = null;
            ISubItemConnable oSubItemConnectable = null;

            NetworkProfile oAppProfile = new NetworkProfile();

            foreach (INetworkVariable oVbNV in oVbProfile.NVs)
            {
                if (!oVbNV.IsConnected)
                {
                    continue;
                }

                // The cast requires the dictionary entry for an NV key to be a NetworkNV.
                NetworkNV oAppNV = (NetworkNV)oItemsDictionary.GetItem(oVbNV.ExtendedKey);

                oAppProfile.AddItem(oAppNV);

                // This part of the code is to handle the inter engine links  [Jira] [FX-418] - Data not getting propagated over to the Global Variables UI
                oSubItemConnectable = oVbNV.LinkedSource;
                // A linked source that is not an INetworkVariable, or no source at all, leaves the
                // NV without links.
                if ((oSubItemConnectable as INetworkVariable) != null)
                {
                    sSrc = ((INetworkVariable)oSubItemConnectable).ExtendedKey;
                    NetworkNV oAppNV1 = (NetworkNV)oItemsDictionary.GetItem(sSrc);
                    // For an input NV, the source item is still looked up, but neither item is
                    // changed.
                    if (oAppNV.Direction == JALBERIO.Common.Items.eDirection.Output)
                    {
                        oAppNV.Source = oAppNV1;
                        // Removing all the targets, and adding the NV as the target
                        oAppNV1.Targets.Clear();
                        oAppNV1.Targets.Add(oAppNV);
                    }
                }
            }

            foreach (IConfigProperty oVbCP in oVbProfile.CPs)
            {
                if (!oVbCP.IsConnected)
                {
                    continue;
                }

                NetworkCP oAppCP = (NetworkCP)oItemsDictionary.GetItem(oVbCP.ExtendedKey);

                oAppProfile.AddItem(oAppCP);
            }

            return oAppProfile;
        }
    }
}
