using JALBERIO.Common.Skin;
using JALBERIO.Common.Network;
using JALBERIO.Common.Items;

namespace JALBERIO.FX.Profiles.Skin
{
    public enum ReferenceTypes
    {
        N2,
        LON,
        BACNet,
        EXPRESS
    }

    /// <summary>
    /// Helper class for building a SkinProfile from a NetworkProfile
    /// </summary>
    public class SkinProfileBuilder
    {
        /// <summary>
        /// Ctor
        /// </summary>
        private SkinProfileBuilder() { }

        /// <summary>
        /// Build a SkinProfile from the provided NetworkProfile
        /// </summary>
        public static ISkinProfile Build(INetworkProfile np)
        {
            // A null network profile yields an empty skin profile, not an exception.
            SkinProfile sp = new SkinProfile();

            // should never be null
            if (np != null)
            {
                int cpIndex = 0;
                int nvIndex = 0;
                int index = 0;
                ISkinItem skinItem = null;

                // Permanent and non-permanent items are numbered separately, each counting from 0
                // in list order. For example, the sequence P, N, P gives the indexes 0, 0, 1.
                // These indexes end up in the cp and nv Express references.
                foreach (INetworkItem ni in np.NetworkItems)
                {
                    if (ni.IsPermanent)
                        index = cpIndex++;
                    else
                        index = nvIndex++;

                    // skins are generated not only from the item's information but from protocol profiles also
                    if ((np.UsedProtocolsFlag & eProtocolProfiles.N2Open) == eProtocolProfiles.N2Open)
                        skinItem = new SkinItem(ni, index, false, np.GetProtocolProfile(eProtocolProfiles.N2Open));
                    else
                        skinItem = new SkinItem(ni, index, false);

                    sp.AddItem(skinItem);
                }
            }
            return sp;
        }
    }
}
