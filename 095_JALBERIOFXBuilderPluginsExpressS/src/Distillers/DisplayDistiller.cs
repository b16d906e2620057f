/*
 * Drops the local display, the remote display, or both from the first device application of a
 * template, according to the two flags given at construction. It returns null rather than any
 * messages.
 */
using JALBERIO.Common.Application;
using JALBERIO.Common.Displays;
using JALBERIO.FXBuilder.Plugins.Express.Server.Distillers;

namespace JALBERIO.FXBuilder.Plugins.Express.Server.Distillers
{
    public class DisplayDistiller
    {
        #region Private Variables
        private bool m_local;
        private bool m_remote;
        #endregion

        #region Constructors
        public DisplayDistiller( bool filterLocal, bool filterRemote )
        {
            m_local = filterLocal;
            m_remote = filterRemote;
        }
        #endregion

        #region Public Members
        public DistillingMessages Distill( IApplicationTemplate oAppTemplate )
        {
            // Only index 0 is touched, so other device applications keep their displays.
            if (m_local == true)
                oAppTemplate.DeviceApplications[0].Displays.Locale = null;

            if (m_remote == true)
                oAppTemplate.DeviceApplications[0].Displays.Remote = null;

            return null;
        }
        #endregion
    }
}
