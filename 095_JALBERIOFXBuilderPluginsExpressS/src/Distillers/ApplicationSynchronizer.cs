/*
 * Collects the items and elements removed during extraction, later notifies every device's
 * displays about them, and lets each protocol profile in use resynchronize the template. Callers
 * first register removals through AddRemovedItem and AddRemovedElement, then call Synchronize. The
 * lists are never cleared, so a second Synchronize repeats the notifications for everything
 * registered so far. SynchronizeProtocols works from the template's network profile and does not
 * read the registered lists.
 */
using System.Collections.Generic;
using JALBERIO.Common.Application;
using JALBERIO.Common.Macro;
using JALBERIO.Common.Application.ConfiguarableMethod;
using JALBERIO.Common.Items;
using JALBERIO.Common.Network;
using JALBERIO.FX.Profiles.BACnet.Interfaces;
using JALBERIO.Common.Objects;

namespace JALBERIO.FXBuilder.Plugins.Express.Server.Distillers
{
    public class ApplicationSynchronizer
    {
        #region Private Variables
        /// <summary>
        /// Removed items in registration order; duplicates are kept and would be notified twice.
        /// </summary>
        List<IApplicationItem> m_Items;

        List<IApplicationElement> m_AppElements;

        IApplicationTemplate m_AppTemplate;
        #endregion

        #region Constructors
        public ApplicationSynchronizer( IApplicationTemplate oAppTemplate )
        {
            m_AppTemplate = oAppTemplate;
            m_Items = new List<IApplicationItem>();
            m_AppElements = new List<IApplicationElement>();
        }
        #endregion

        #region Public Members
        public void AddRemovedItem( IApplicationItem oItem )
        {
            m_Items.Add( oItem );
        }

        public void AddRemovedElement(IApplicationElement oElement)
        {
            m_AppElements.Add(oElement);
        }

        public virtual void Synchronize()
        {
            // Items are processed before elements. For each item, every device application is
            // visited, and both its local and remote display are notified if they implement
            // ICFMSynchronizable; displays that do not are skipped.
            foreach (IApplicationItem item in m_Items)
            {
                foreach (IDeviceApplication device in m_AppTemplate.DeviceApplications)
                {
                    ICFMSynchronizable syncherable = device.Displays.Locale as ICFMSynchronizable;
                    if (syncherable != null)
                        syncherable.SynchronizeOnItemExtraction(item);
                    syncherable = device.Displays.Remote as ICFMSynchronizable;
                    if (syncherable != null)
                        syncherable.SynchronizeOnItemExtraction(item);
                }
            }

            // Elements are notified only after all items, through the object-extraction callback
            // instead of the item one.
            foreach (IApplicationElement appElement in m_AppElements)
            {
                foreach (IDeviceApplication device in m_AppTemplate.DeviceApplications)
                {
                    ICFMSynchronizable syncherable = device.Displays.Locale as ICFMSynchronizable;
                    if (syncherable != null)
                        syncherable.SynchronizeOnObjectExtraction(appElement);
                    syncherable = device.Displays.Remote as ICFMSynchronizable;
                    if (syncherable != null)
                        syncherable.SynchronizeOnObjectExtraction(appElement);
                }
            }
        }

        public void SynchronizeProtocols()
        {
            // Each protocol below is synchronized only when its bit is set in the flags. For
            // example, a value holding BACnet and LON synchronizes those two in that order and
            // skips N2.
            eProtocolProfiles usedProtocol = m_AppTemplate.NetworkProfile.UsedProtocolsFlag;

            #region BACnet
            if ((usedProtocol & eProtocolProfiles.BACnet) == eProtocolProfiles.BACnet)
            {
                IBACnetProfile bacnetProfile = m_AppTemplate.NetworkProfile.GetProtocolProfile(eProtocolProfiles.BACnet) as IBACnetProfile;
                bacnetProfile.Synchronize(m_AppTemplate);
            }
            #endregion

            #region N2
            if ((usedProtocol & eProtocolProfiles.N2Open) == eProtocolProfiles.N2Open)
            {
                JALBERIO.Common.Network.N2.IN2Profile n2Profile = m_AppTemplate.NetworkProfile.GetProtocolProfile(eProtocolProfiles.N2Open) as JALBERIO.Common.Network.N2.IN2Profile;
                n2Profile.Synchronize(m_AppTemplate);
            }
            #endregion

            #region LON
            if ((usedProtocol & eProtocolProfiles.LON) == eProtocolProfiles.LON)
            {
                JALBERIO.Common.Network.LON.ILONProfile lonProfile = m_AppTemplate.NetworkProfile.GetProtocolProfile(eProtocolProfiles.LON) as JALBERIO.Common.Network.LON.ILONProfile;
                lonProfile.Synchronize(m_AppTemplate);
            }
            #endregion
        }
        #endregion
    }
}
