/*
 * Tracks how many universal-input, digital-input, analog-output and digital-output channels remain
 * free on one IOM model during placement, and holds the hardware objects assigned to it. Counters
 * start at the model's capacities and go down on UseChannel and up on ReleaseChannel.
 * GetFreeChannels reads the counter for an object type. The counters are not clamped, so using
 * more channels than exist leaves a negative count. ResetChannelUsage returns all four counters to
 * capacity.
 */
using System;
using System.Collections.Generic;
using JALBERIO.Common.Devices.IOMs;
using JALBERIO.Common.Devices;
using JALBERIO.FXBuilder.Express.Server.HwObjects;
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Common.Types;
using JALBERIO.Common.Items;

namespace JALBERIO.FXBuilder.Plugins.Express.Server.IOM
{
    public class IOMApplicationModel
    {
        IIOMModel m_IOM;
        /// <summary>
        /// Starts empty; callers add and remove placed objects through the IOMObjects property.
        /// </summary>
        List<BaseHwObj> m_currtentIOMObjects;
        int m_numberOfIOMObjects;
        IIOMDevice m_IOMDevice;
        /// <summary>
        /// Position of this IOM within the owning couple's list, fixed at construction.
        /// </summary>
        int m_index;

        int m_FreeUI = 0;
        int m_FreeDI = 0;
        int m_FreeAO = 0;
        int m_FreeDO = 0;

        JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IChannel> m_supportedIOMChannels;
        /// <summary>
        /// The free counters are filled from the model before the index and object list are set, so
        /// a new instance reports full capacity.
        /// </summary>
        public IOMApplicationModel(int index, IIOMModel oIOM)
        {
            m_IOM = oIOM;
            m_supportedIOMChannels = pInitilizeChannels(oIOM);
            ResetChannelUsage();
            m_index = index;
            m_currtentIOMObjects = new List<BaseHwObj>();
        }

        public JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IChannel> SupportedIOMChannels
        {
            get { return m_supportedIOMChannels; }
        }

        /// <summary>
        /// AI and all universal variants draw from the universal-input pool, and DI_IC shares the
        /// DI pool. Types not listed change nothing.
        /// </summary>
        public void UseChannel(eObjectType oType)
        {
            switch (oType)
            {
                case eObjectType.DI:
                case eObjectType.DI_IC:
                    m_FreeDI--;
                    break;
                case eObjectType.AO:
                    m_FreeAO--;
                    break;
                case eObjectType.DO:
                    m_FreeDO--;
                    break;
                case eObjectType.AI:
                case eObjectType.UI:
                case eObjectType.UI_AI:
                case eObjectType.UI_DI:
                    m_FreeUI--;
                    break;
                default:
                    break;
            }
        }

        /// <summary>
        /// Mirror of UseChannel for the same type groups. Calling it without a matching use raises
        /// a counter above the model's capacity.
        /// </summary>
        public void ReleaseChannel(eObjectType oType)
        {
            switch (oType)
            {
                case eObjectType.DI:
                case eObjectType.DI_IC:
                    m_FreeDI++;
                    break;
                case eObjectType.AO:
                    m_FreeAO++;
                    break;
                case eObjectType.DO:
                    m_FreeDO++;
                    break;
                case eObjectType.AI:
                case eObjectType.UI:
                case eObjectType.UI_AI:
                case eObjectType.UI_DI:
                    m_FreeUI++;
                    break;
                default:
                    break;
            }
        }

        /// <summary>
        /// Returns 0 for any type outside the four pools.
        /// </summary>
        public int GetFreeChannels(eObjectType eChType)
        {
            int result = 0;
            switch (eChType)
            {
                case eObjectType.DI:
                case eObjectType.DI_IC:
                    result = m_FreeDI;
                    break;
                case eObjectType.AI:
                case eObjectType.UI:
                case eObjectType.UI_DI:
                case eObjectType.UI_AI:
                    result = m_FreeUI;
                    break;
                case eObjectType.AO:
                    result = m_FreeAO;
                    break;
                case eObjectType.DO:
                    result = m_FreeDO;
                    break;
                default:
                    break;
            }
            return result;
        }

        public int Index
        {
            get { return m_index; }
        }
        
        public IIOMModel IOM
        {
            get { return m_IOM; }
        }

        public List<BaseHwObj> IOMObjects
        {
            get { return m_currtentIOMObjects; }
        }

        /// <summary>
        /// Plain stored value; nothing in this class computes it.
        /// </summary>
        public int NumberOfIOMObjects
        {
            get { return m_numberOfIOMObjects; }
            set { m_numberOfIOMObjects = value; }
        }

        public IIOMDevice IOMDevice
        {
            get { return m_IOMDevice; }
        }

        internal void SetRelatedDevice(IIOMDevice oIOMDevice)
        {
            m_IOMDevice = oIOMDevice;
        }
        
        internal void ResetChannelUsage()
        {
            m_FreeUI = m_IOM.NumberOfUniversalInputs;
            m_FreeDI = m_IOM.NumberOfDigitalInput;
            m_FreeAO = m_IOM.NumberOfAnalogOutput;
            m_FreeDO = m_IOM.NumberOfDigitalOutput;
        }

        #region overrides
        /// <summary>
        /// Equality depends only on the IOM model, so two instances at different indexes with
        /// different usage can be equal.
        /// </summary>
        public override bool Equals(object obj)
        {
            bool result = false;
            IOMApplicationModel other = obj as IOMApplicationModel;
            if (other != null)
            {
                result = m_IOM.Equals(other.IOM);
            }
            return result;
        }
        
        public override string ToString()
        {
            return m_IOM.ToString();
        }
        #endregion

        private JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IChannel> pInitilizeChannels(IIOMModel oIOM)
        {
            return oIOM.SupportedChannels.Clone();
        }
    }

}
