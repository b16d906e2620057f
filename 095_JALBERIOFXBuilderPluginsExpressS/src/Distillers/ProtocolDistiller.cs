using System;
using JALBERIO.Common.Application;
using JALBERIO.Common.Network;

namespace JALBERIO.FXBuilder.Plugins.Express.Server.Distillers
{
    /// <summary>
    /// Removes the network protocol profiles that are not named in the maintained set.
    /// </summary>
    public class ProtocolDistiller
    {
        #region Private Variables
        eProtocolProfiles       m_MantainedProfiles;
        #endregion

        #region Constructors
        /// <summary>
        /// The string is parsed with Enum.Parse, so a comma-separated list of names combines flags,
        /// and an unknown name throws.
        /// </summary>
        public ProtocolDistiller(string protocol)
        {
            m_MantainedProfiles = (eProtocolProfiles)Enum.Parse(typeof(eProtocolProfiles), protocol);
        }
        #endregion

        #region Public Members
        public DistillingMessages Distill( IApplicationTemplate oAppTemplate )
        {
            // A profile is removed unless all of its bits are present in the maintained set.
            if ((eProtocolProfiles.LON_Profile & m_MantainedProfiles ) != eProtocolProfiles.LON_Profile )
                oAppTemplate.NetworkProfile.RemoveProtocolProfile(eProtocolProfiles.LON_Profile);

            if ( ( eProtocolProfiles.BACnet_Profile & m_MantainedProfiles)!= eProtocolProfiles.BACnet_Profile )
                oAppTemplate.NetworkProfile.RemoveProtocolProfile(eProtocolProfiles.BACnet_Profile);

            if ( ( eProtocolProfiles.N2_Profile & m_MantainedProfiles) != eProtocolProfiles.N2_Profile )
                oAppTemplate.NetworkProfile.RemoveProtocolProfile(eProtocolProfiles.N2_Profile);

            // No messages are produced, and callers receive null.
            return null;
        }
        #endregion
    }
}
