/*
 * Saves and restores the hardware-object configuration around a workflow step so that the step can
 * be undone. DoCommit creates IOM objects when the selected device has IOMs, then snapshots every
 * hardware object into a memento. DoRollBack returns the context to its previous application,
 * rebuilds the hardware objects and their channels, and then reapplies that snapshot. Snapshot
 * entries are matched to live objects by a key built from the wrapped object's key and its mapped
 * channel index. DoRollBack needs m_Memento, which only DoCommit sets, so a commit must come
 * before the rollback.
 */
using System;
using System.Collections.Generic;
using JALBERIO.FX.Applications.Data;
using JALBERIO.FXBuilder.Express.Server.HwObjects;
using JALBERIO.FXBuilder.Plugins.Express.Server.IOM;

namespace JALBERIO.FXBuilder.Plugins.Express.Server.StepControllers
{
    internal class HwConfigurationController :
        StepController, IMementable<JALBERIO.Utilities.Collections.Generics.IReadOnlyList<HwConfigurationController.HwObjConfiguration>>
    {
        /// <summary>
        /// Snapshot from the most recent DoCommit; DoRollBack reads it.
        /// </summary>
        private Memento<JALBERIO.Utilities.Collections.Generics.IReadOnlyList<HwObjConfiguration>> m_Memento;

        #region CONSTRUCTOR ========================================================================

        public HwConfigurationController(ExpressContext oContext,
            JALBERIO.Utilities.Workflows.IWorkflowProgressHandler progressHandler)
            : base(oContext, progressHandler)
        {
        }
        #endregion =================================================================================

        #region STEP CONTROLLER ====================================================================

        /// <summary>
        /// The order matters: the previous application is restored and the hardware objects are
        /// refreshed first. Channels are then reset and redeployed. Only after that is the snapshot
        /// reapplied, so saved values land on the rebuilt objects rather than being overwritten by
        /// deployment.
        /// </summary>
        protected override bool DoRollBack(CfmEventArgs e)
        {
            bool flag = false;

            m_Context.RestorePreviousApplication();
            m_Context.RefreshHwObjects();

            var channelsDepoyer = new ChannelsDeployer(m_Context);
            channelsDepoyer.ResetDestinationDIChannels();
            channelsDepoyer.DeployChannels();

            RestoreMemento(m_Memento);

            flag = true;

            return flag;
        }

        protected override bool DoCommit(CfmEventArgs e)
        {
            bool flag = false;
            // IOM objects are added to the application only when the selected device reports at
            // least one IOM.
            if (m_Context.SelectedDeviceIOM.NumberOfIOM > 0)
            {
                var iomDirector = new IOMDirector(m_Context);
                iomDirector.CreateIOMObjetsInApplication();
            }
            // The snapshot is taken after IOM creation, so it holds the configuration as this
            // commit leaves it.
            m_Memento = SaveMemento();
            flag = true;
            return flag;
        }
        #endregion

        #region MEMBERS ============================================================================

        /// <summary>
        /// Builds one HwObjConfiguration per hardware object in the container, in container order,
        /// and wraps the list read-only in a new memento.
        /// </summary>
        public Memento<JALBERIO.Utilities.Collections.Generics.IReadOnlyList<HwConfigurationController.HwObjConfiguration>> SaveMemento()
        {
            Memento<JALBERIO.Utilities.Collections.Generics.IReadOnlyList<HwObjConfiguration>> memento =
                new Memento<JALBERIO.Utilities.Collections.Generics.IReadOnlyList<HwObjConfiguration>>();

            List<HwObjConfiguration> stored = new List<HwObjConfiguration>();
            HwObjConfiguration newHwConfig;
            foreach (BaseHwObj hwobj in m_Context.HwObjectContainer.AllHwObjects)
            {
                newHwConfig = new HwObjConfiguration();
                // The key joins the wrapped key and the mapped channel index, for example "AI1"
                // and 2 give "AI1@2". RestoreMemento and TargetDeviceController use the same form.
                newHwConfig.Key = hwobj.WrappedObject.Key + "@" + hwobj.MappedChannelIndex;
                newHwConfig.Localization = hwobj.Localization;
                newHwConfig.IOMIndex = hwobj.ExternalIndex;

                newHwConfig.IOMDestinationChannel = hwobj.IOMDestinationChannel;

                // When the object has no setup for its mapped channel, SetupValue stays at the
                // struct default of 0.
                if (hwobj.GetSetup(hwobj.MappedChannelIndex) != null)
                {
                    newHwConfig.SetupValue = hwobj.GetSetup(hwobj.MappedChannelIndex).ToState().Value;
                }

                newHwConfig.ChannelNumber = hwobj.GetChannel(hwobj.MappedChannelIndex);

                stored.Add(newHwConfig);
            }

            memento.CurrentState = new Utilities.Collections.Generics.ReadOnlyList<HwObjConfiguration>(stored);
            return memento;
        }

        /// <summary>
        /// Each live object looks up its snapshot entry by the same composite key. Localization and
        /// IOM index are applied before the destination channel, setup and channel number.
        /// </summary>
        public void RestoreMemento(Memento<JALBERIO.Utilities.Collections.Generics.IReadOnlyList<HwConfigurationController.HwObjConfiguration>> memento)
        {
            HwObjConfiguration config;
            foreach (BaseHwObj hwobj in m_Context.HwObjectContainer.AllHwObjects)
            {
                string objKey = hwobj.WrappedObject.Key + "@" + hwobj.MappedChannelIndex;
                config = memento.CurrentState.Find(o => o.Key == objKey);

                pRestoreLocalization(hwobj, config);
                pRestoreIOMIndex(hwobj, config);

                hwobj.IOMDestinationChannel = config.IOMDestinationChannel;

                pRestoreSetup(hwobj, config);
                pRestoreChannel(hwobj, config);
            }
        }

        /// <summary>
        /// Any exception thrown by SetChannel is swallowed. The object keeps its current channel
        /// and the restore loop carries on with the next object.
        /// </summary>
        private void pRestoreChannel(BaseHwObj oHwObj, HwObjConfiguration objInfo)
        {
            try
            {
                oHwObj.SetChannel(oHwObj.MappedChannelIndex, objInfo.ChannelNumber);
            }
            catch { }
        }

        /// <summary>
        /// The saved value is applied only while the object still has a setup for its mapped
        /// channel and Converter.OutOfRange accepts the value against that setup's type, taken as
        /// an IEnumType.
        /// </summary>
        private void pRestoreSetup(BaseHwObj oHwObj, HwObjConfiguration objInfo)
        {
            if (oHwObj.GetSetup(oHwObj.MappedChannelIndex) != null)
            {
                JALBERIO.Common.Types.IEnumType dataType =
                        oHwObj.GetSetup(oHwObj.MappedChannelIndex).Type as JALBERIO.Common.Types.IEnumType;

                if (!JALBERIO.Common.Items.Converter.OutOfRange(dataType, objInfo.SetupValue))
                {
                    oHwObj.SetSetup(oHwObj.MappedChannelIndex, objInfo.SetupValue);
                }
            }
        }

        private void pRestoreIOMIndex(BaseHwObj oHwObj, HwObjConfiguration objInfo)
        {
            // An index of -1 is always restored; any other index only when it is below the IOM
            // count. With 2 IOMs, a saved 1 is applied, while a saved 3 leaves the current index.
            if (objInfo.IOMIndex == -1 || m_Context.SelectedDeviceIOM.NumberOfIOM > objInfo.IOMIndex)
            {
                oHwObj.ExternalIndex = objInfo.IOMIndex;
            }
        }

        private void pRestoreLocalization(BaseHwObj oHwObj, HwObjConfiguration objInfo)
        {
            // Device localization is always restored; any other localization only when the
            // selected device has at least one IOM.
            if (objInfo.Localization == eObjectLocalization.Device ||
                m_Context.SelectedDeviceIOM.NumberOfIOM > 0)
            {
                oHwObj.SetLocalization(objInfo.Localization, null);
            }
        }

        #endregion ================================================================================
        #region NESTED TYPES ======================================================================

        /// <summary>
        /// One snapshot entry per hardware object; Key identifies the object when the snapshot is
        /// restored.
        /// </summary>
        public struct HwObjConfiguration
        {
            public string Key;
            public eObjectLocalization Localization;
            public eObjectType IOMDestinationChannel;
            public int IOMIndex;
            /// <summary>
            /// Store last setup selected
            /// </summary>
            public int SetupValue;
            /// <summary>
            /// Store last channel selected
            /// </summary>
            public int ChannelNumber;
        }
        #endregion ================================================================================
    }
}
