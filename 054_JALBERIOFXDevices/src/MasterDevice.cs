/*
 * Defines a master device: a Device always created with type H and a fixed false flag. It adds
 * four capacity limits, for distributed NVs, distributed CPs, struct variables and array
 * variables. Each limit starts from a default and is replaced only by a positive constructor
 * argument.
 */
using System;
using System.Collections.Generic;
using JALBERIO.Common.Objects;

namespace JALBERIO.FX.Devices
{
    [Serializable]
    public class MasterDevice : Device, JALBERIO.Common.Devices.IMasterDevice
    {
        /// <summary>
        /// The defaults 2048, 2048, 255 and 32 stay in force when the matching constructor argument
        /// is zero or negative.
        /// </summary>
        protected int m_nMaxNumDistributedNV = 2048;
        protected int m_nMaxNumDistributedCP = 2048;
        protected int m_nMaxStructVariables = 255;
        protected int m_nMaxArrayVariables = 32;

        public MasterDevice(String Name, String FWVersion, String Category,
            bool isVirtualDevice, IFwDimension FWDimension, System.Drawing.Icon Icon, 
            String Description, String FamilyID, Int16 MaxNumObjects, List<HWPort> HWPorts,
            Int16 MaxNumNV, Int16 MaxNumCP, List<String> objectsList, Int32 numIOMChannels, JALBERIO.Utilities.Collections.Generics.IReadOnlyList<JALBERIO.Common.Devices.IChannel> oChannels,
            bool canBeConfigurableMethodTarget, 
            short nMaxNumDistributedNV,
            short nMaxNumDistributedCP,
            short nMaxStructVariables,
            short nMaxArrayVariables)
            :
            base(Name ,FWVersion, JALBERIO.Common.Devices.eDeviceType.H, Category, false, 
            isVirtualDevice, FWDimension, Icon, Description, FamilyID,
            MaxNumObjects, HWPorts, MaxNumNV, MaxNumCP, objectsList, numIOMChannels, oChannels, canBeConfigurableMethodTarget)
        {
            // The arguments are short, so a limit set here is at most 32767. A value of 0 means
            // keep the default: for example, nMaxArrayVariables 0 leaves MaxNumArrayVariables at
            // 32.
            if (nMaxNumDistributedNV > 0)
                this.m_nMaxNumDistributedNV = nMaxNumDistributedNV;
            if (nMaxNumDistributedCP > 0)
                this.m_nMaxNumDistributedCP = nMaxNumDistributedCP;
            if (nMaxStructVariables > 0)
                this.m_nMaxStructVariables = nMaxStructVariables;
            if (nMaxArrayVariables > 0)
                this.m_nMaxArrayVariables = nMaxArrayVariables;
        }

        #region IMasterDevice Members

        public int MaxNumDistributedCP
        {
            get { return m_nMaxNumDistributedCP; }
        }

        public int MaxNumDistributedNV
        {
            get { return m_nMaxNumDistributedNV; }
        }

        public int MaxNumStructVariables
        {
            get { return m_nMaxStructVariables; }
        }

        public int MaxNumArrayVariables
        {
            get { return m_nMaxArrayVariables; }
        }
        #endregion

    }
}
