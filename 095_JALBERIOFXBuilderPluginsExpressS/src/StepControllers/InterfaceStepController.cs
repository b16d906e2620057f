/*
 * Applies the interface choices of a workflow step, namely the local and remote display and the
 * network protocol, to the application template and recomputes which IOM/device pairs remain
 * usable. Before anything changes, DoCommit captures the current displays, the active protocol
 * profiles and the context's channel memento in a CurrentStateMemento. DoRollBack hands the
 * template back to that object to restore. DoRollBack relies on _memento from an earlier DoCommit.
 */
using System;
using System.Collections.Generic;
using JALBERIO.Common.Application;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Macro;
using JALBERIO.Common.Network;
using JALBERIO.FXBuilder.Plugins.Express.Server.Distillers;

namespace JALBERIO.FXBuilder.Plugins.Express.Server.StepControllers
{
    internal class InterfaceStepController : StepController
    {
        /// <summary>
        /// Holds the interface state of the first device application and the network profile as it
        /// was before a commit.
        /// </summary>
        class CurrentStateMemento
        {
            private List<IProtocolProfile> _profiles;
            private IDisplayApplication m_LocalDisplay;
            private IDisplayApplication m_RemoteDisplay;
            private ExpressContext m_Context;

            #region CHANGING APPROVED OBJECTS ==========================================================

            /// <summary>
            /// The channel snapshot is kept by the context itself through StoreChannelMemento; this
            /// object only triggers that call and, in Restore, the matching RestoreChannelMemento.
            /// </summary>
            public CurrentStateMemento(ExpressContext oContext)
            {
                m_Context = oContext;
                IApplication oApp = oContext.ApplicationTemplate;

                pStoreProtocolProfile(oApp.NetworkProfile);
                pStoreDisplays(oApp.DeviceApplications[0].Displays);

                oContext.StoreChannelMemento();
            }

            /// <summary>
            /// Profiles are written back one by one with SetProtocolProfile. Only protocols that
            /// were active at capture time are restored.
            /// </summary>
            public void Restore(IApplication target)
            {
                target.DeviceApplications[0].Displays.Locale = m_LocalDisplay;
                target.DeviceApplications[0].Displays.Remote = m_RemoteDisplay;

                foreach (IProtocolProfile oProfile in _profiles)
                {
                    target.NetworkProfile.SetProtocolProfile(oProfile);
                }

                m_Context.RestoreChannelMemento();
            }
            private void pStoreDisplays(IDisplays oDisplays)
            {
                m_LocalDisplay = oDisplays.Locale;
                m_RemoteDisplay = oDisplays.Remote;
            }
            private void pStoreProtocolProfile(INetworkProfile oProfile)
            {
                _profiles = new List<IProtocolProfile>();
                // Each protocol is tested as a bit in UsedProtocolsFlag. If the BACnet and N2Open
                // bits are set, for example, two profiles are stored, BACnet first.
                if (((int)oProfile.UsedProtocolsFlag & (int)eProtocolProfiles.BACnet) == (int)eProtocolProfiles.BACnet)
                {
                    _profiles.Add(oProfile.GetProtocolProfile(eProtocolProfiles.BACnet));
                }
                if (((int)oProfile.UsedProtocolsFlag & (int)eProtocolProfiles.Modbus_RTU) == (int)eProtocolProfiles.Modbus_RTU)
                {
                    _profiles.Add(oProfile.GetProtocolProfile(eProtocolProfiles.Modbus_RTU));
                }
                if (((int)oProfile.UsedProtocolsFlag & (int)eProtocolProfiles.N2Open) == (int)eProtocolProfiles.N2Open)
                {
                    _profiles.Add(oProfile.GetProtocolProfile(eProtocolProfiles.N2Open));
                }
            }
            #endregion
        }


        private CurrentStateMemento _memento;

        #region CONSTRUCTOR ========================================================================

        public InterfaceStepController(ExpressContext oContext,
            JALBERIO.Utilities.Workflows.IWorkflowProgressHandler progressHandler)
            : base(oContext, progressHandler)
        {
        }
        #endregion =================================================================================

        #region STEP CONTROLLER ====================================================================

        protected override bool DoRollBack(CfmEventArgs e)
        {
            bool flag = false;

            _memento.Restore(m_Context.ApplicationTemplate);

            flag = true;
            return flag;
        }

        /// <summary>
        /// e must be a CfmInterfaceStepEventArgs. The memento is built before any selection is
        /// written, so it holds the state from before this commit.
        /// </summary>
        protected override bool DoCommit(CfmEventArgs e)
        {
            bool flag = false;

            CfmInterfaceStepEventArgs eNew = e as CfmInterfaceStepEventArgs;
            
            _memento = new CurrentStateMemento(m_Context);

            m_Context.SelectedLocalDisplay = eNew.LocalDisplay;
            m_Context.SelectedRemoteDisplay = eNew.RemoteDisplay;

            // Each flag is true when the corresponding display selection is the string "None".
            DisplayDistiller displayDistiller =
                new DisplayDistiller(m_Context.SelectedLocalDisplay == "None", m_Context.SelectedRemoteDisplay == "None");
            displayDistiller.Distill(m_Context.ApplicationTemplate);

            // Enum.Parse takes the protocol name as given and throws ArgumentException for a name
            // that is not an eProtocolProfiles member.
            m_Context.SelectedProtocol =
                (eProtocolProfiles)Enum.Parse(typeof(eProtocolProfiles), eNew.Protocol);
            ProtocolDistiller protocolDistiller =
                new ProtocolDistiller(m_Context.SelectedProtocol.ToString());
            protocolDistiller.Distill(m_Context.ApplicationTemplate);

            var synchronizer = new ApplicationSynchronizer(m_Context.ApplicationTemplate);
            synchronizer.SynchronizeProtocols();

            // The statistics are recalculated after channels are remapped and before filtering
            // runs. Filtering then replaces both the approved IOM/device couples and the
            // rejected-device list in the context.
            DevicesFilterEngine devFilterEngine = new DevicesFilterEngine(this.m_ProgressHandler, m_Context);

            IContainerElementStatistics oLogic = (m_Context.ApplicationTemplate as IContainerElement).Statistics;

            //REBUILD THE CHANNELS QUEUES
            ChannelsDeployer ChnlDeployer = new ChannelsDeployer(m_Context);
            ChnlDeployer.RemapAllChannels();

            oLogic.Calculate();
            m_Context.Approved_IOM_Device_Couples =
                    devFilterEngine.ExecuteFiltering(m_Context.Platform_IOM_Device_Couples, m_Context.ApplicationTemplate);
            m_Context.RejectedDevices = devFilterEngine.GetExclusionList();

            flag = true;
            return flag;
        }
        #endregion
    }
}
