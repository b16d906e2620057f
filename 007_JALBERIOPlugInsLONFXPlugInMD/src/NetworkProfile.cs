using JALBERIO.FX.Profiles;

namespace JALBERIO.PlugIns.LON.FXPlugIn.MD
{
    /// <summary>
    /// The LON side of an application's network profile as the MD-20 file system holds it: the CP files
    /// (networkSCPTsInfo) and the SNVT description table (mappedSNVTsBuilder), built once from the profile
    /// that FXAPDDownloader.createNetProfile reads from the APD.
    /// </summary>
    public class NetworkProfile
    {
        private NetworkSCPTsInfo m_SCPTsInfo;
        private MappedSNVTsBuilder m_MappedSNVTsBuilder;

        public NetworkProfile(JALBERIO.FX.Profiles.NetworkProfile profile)
        {
            m_SCPTsInfo = new NetworkSCPTsInfo(profile.CPs);
            m_MappedSNVTsBuilder = new MappedSNVTsBuilder(profile.NVs);
        }

        /// <summary>
        /// A profile built from an APD is taken as it is; no profile (no Profile element) stays null.
        /// </summary>
        public static implicit operator NetworkProfile(JALBERIO.FX.Profiles.NetworkProfile profile)
        {
            return profile == null ? null : new NetworkProfile(profile);
        }

        public NetworkSCPTsInfo networkSCPTsInfo
        {
            get { return m_SCPTsInfo; }
        }

        public MappedSNVTsBuilder mappedSNVTsBuilder
        {
            get { return m_MappedSNVTsBuilder; }
        }

        public int numberOfSNVTs
        {
            get { return m_MappedSNVTsBuilder.getSNVTsDescTableSize(); }
        }

        public NVDefinitionInfo getSNVT(int index)
        {
            return m_MappedSNVTsBuilder[index];
        }
    }
}
