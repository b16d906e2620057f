/*
 * Keeps only the protocol profiles named at construction. LON, BACnet and N2Open are each removed
 * from the template's network profile if they are not among them, and the method returns null.
 */
using System;
using JALBERIO.Common.Application;
using JALBERIO.Common.Network;

namespace JALBERIO.FXBuilder.Plugins.Express.Server.Distillers
{
    public class ProtocolDistiller
    {
        #region Private Variables
        eProtocolProfiles       m_MantainedProfiles;
        #endregion

        #region Constructors
        public ProtocolDistiller(string protocol)
        {
            // Enum.Parse combines comma-separated names, so "LON, BACnet" keeps both and removes
            // only N2Open. A name it does not recognise throws ArgumentException.
            m_MantainedProfiles = (eProtocolProfiles)Enum.Parse(typeof(eProtocolProfiles), protocol);
        }
        #endregion

        #region Public Members
        public DistillingMessages Distill( IApplicationTemplate oAppTemplate )
        {
            if ((eProtocolProfiles.LON & m_MantainedProfiles ) != eProtocolProfiles.LON )
                oAppTemplate.NetworkProfile.RemoveProtocolProfile(eProtocolProfiles.LON);

            if ( ( eProtocolProfiles.BACnet & m_MantainedProfiles)!= eProtocolProfiles.BACnet )
                oAppTemplate.NetworkProfile.RemoveProtocolProfile(eProtocolProfiles.BACnet);

            if ( ( eProtocolProfiles.N2Open & m_MantainedProfiles) != eProtocolProfiles.N2Open )
                oAppTemplate.NetworkProfile.RemoveProtocolProfile(eProtocolProfiles.N2Open);

            return null;
        }
        #endregion
    }
}
