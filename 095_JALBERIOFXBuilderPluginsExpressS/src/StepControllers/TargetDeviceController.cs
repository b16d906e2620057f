/*
 * Applies the target device chosen in a workflow step and undoes that choice on rollback, while
 * keeping hardware channel assignments across a rollback followed by a recommit. DoRollBack saves
 * the current channel number of every hardware object, together with the device name and channels
 * token. It then reverts to the generic device. DoCommit switches to the new device and redeploys
 * channels. If the device name and channels token match those recorded at the last rollback, it
 * reapplies the saved channels. The saved map is used at most once.
 */
using System;
using System.Collections.Generic;
using JALBERIO.FXBuilder.Express.Server.HwObjects;
using JALBERIO.Common.Application;

namespace JALBERIO.FXBuilder.Plugins.Express.Server.StepControllers
{
    internal class TargetDeviceController :
        StepController
    {
        #region FIELDS =============================================================================

        /// <summary>
        /// Maps the key form "wrappedKey@mappedChannelIndex" to a channel number; it is filled by
        /// rollback and cleared after a restore.
        /// </summary>
        private Dictionary<string, int> m_mementoChannelMap;
        private string m_previousDevice;
        private string m_previousChannelsToken;
        private string m_newDevice;
        private string m_newChannelsToken;

        #endregion =================================================================================
        #region CONSTRUCTOR ========================================================================

        public TargetDeviceController(ExpressContext oContext,
            JALBERIO.Utilities.Workflows.IWorkflowProgressHandler progressHandler)
            : base(oContext, progressHandler)
        {
        }
        #endregion =================================================================================

        #region STEP CONTROLLER ====================================================================

        /// <summary>
        /// The name and token are read before RestoreGenericDevice, so they describe the device
        /// being left. DoCommit compares them against the device it switches to.
        /// </summary>
        protected override bool DoRollBack(CfmEventArgs e)
        {
            bool flag = false;
            CfmTargetDeviceStepEventArgs eOld = e as CfmTargetDeviceStepEventArgs;

            _storeCurrentChannelMap();
            DeviceChanger changingDevice = new DeviceChanger(m_Context);

            m_previousDevice = m_Context.ApplicationTemplate.DeviceApplications[0].Device.Name;
            m_previousChannelsToken = m_Context.HwObjectContainer.GetChannelsToken();
            changingDevice.RestoreGenericDevice();
            m_Context.SelectedDeviceIOM = eOld.SelectedDevice;

            flag = true;
            return flag;
        }
        protected override bool DoCommit(CfmEventArgs e)
        {
            CfmTargetDeviceStepEventArgs eNew = e as CfmTargetDeviceStepEventArgs;
            bool flag = false;

            // A null selection throws CfmException instead of returning false.
            if (eNew.SelectedDevice != null)
            {
                m_Context.SelectedDeviceIOM = eNew.SelectedDevice;
                
                #region COMPLEMENTARY PRECONDITIONS

                DeviceChanger changingDevice = new DeviceChanger(m_Context);
                changingDevice.ChangeDevice(eNew.SelectedDevice);
                m_newDevice = m_Context.ApplicationTemplate.DeviceApplications[0].Device.Name;
                // The token is read after ChangeDevice, so the channels of the new device are what
                // get compared with the token saved at rollback.
                m_newChannelsToken = m_Context.HwObjectContainer.GetChannelsToken();
                #endregion

                m_Context.StoreCurrentApplication();
                m_Context.RefreshHwObjects();

                ChannelsDeployer ChnlDeployer = new ChannelsDeployer(m_Context);
                ChnlDeployer.ResetChannelUsage();
                ChnlDeployer.ResetDestinationDIChannels();
                ChnlDeployer.DeployChannels();

                // Original channels are reset only for devices whose name starts with "FXVM".
                if (eNew.SelectedDevice.FxDevice.Name.StartsWith("FXVM"))
                {
                    ChnlDeployer.ResetOriginalChannels();
                }
                // Saved channels are reapplied only when both name and token match the state
                // recorded by the last DoRollBack, after the redeploy above.
                if (m_newDevice == m_previousDevice && m_newChannelsToken == m_previousChannelsToken)
                {
                    _restorePreviousChannelMap();
                }
                flag = true;
            }
            else
            {
                throw new CfmException("Chose a Device!", null, true);
            }

            return flag;
        }
        #endregion

        private void _restorePreviousChannelMap()
        {
            if (m_mementoChannelMap != null)
            {
                int channel;
                string stringKey;
                foreach (JALBERIO.FXBuilder.Express.Server.HwObjects.BaseHwObj hwobj in m_Context.HwObjectContainer.AllHwObjects)
                {
                    channel = -1;
                    stringKey = hwobj.WrappedObject.Key + "@" + hwobj.MappedChannelIndex;
                    // On a missing key, TryGetValue sets channel to 0, replacing the -1. Because
                    // of the check below, unknown objects and stored channels of 0 or less leave
                    // the deployed channel in place.
                    m_mementoChannelMap.TryGetValue(stringKey, out channel);
                    if (channel > 0)
                    {
                        hwobj.SetChannel(hwobj.MappedChannelIndex, channel);
                    }
                }
            }

            // The map is cleared even when nothing was applied, so a later commit never reuses
            // channels from an older rollback.
            m_mementoChannelMap = null;
        }

        private void _storeCurrentChannelMap()
        {
            m_mementoChannelMap = new Dictionary<string, int>();
            string stringKey;
            foreach (JALBERIO.FXBuilder.Express.Server.HwObjects.BaseHwObj hwobj in m_Context.HwObjectContainer.AllHwObjects)
            {
                stringKey = hwobj.WrappedObject.Key + "@" + hwobj.MappedChannelIndex;
                // Dictionary.Add throws if two hardware objects produce the same key, so keys must
                // be unique in the container.
                m_mementoChannelMap.Add(stringKey, hwobj.GetChannel(hwobj.MappedChannelIndex));
            }
        }
    }
}
