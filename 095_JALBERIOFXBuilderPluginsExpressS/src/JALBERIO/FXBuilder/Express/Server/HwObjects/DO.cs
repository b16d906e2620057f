using System;
using System.Collections.Generic;
using JALBERIO.Common.Objects;
using JALBERIO.Common.Devices;
using JALBERIO.FXBuilder.Plugins.Express.Server;
using JALBERIO.Common.Macro;
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.FXBuilder.Express.Server.HwObjects
{
    /// <summary>
    /// Digital output point. A relay group maps several channels on one wrapped object and gets one
    /// DO per mapped channel, index 0 being the master and the rest its children.
    /// </summary>
    public class DO : BaseHwObj
    {
        /// <summary>
        /// Needed so a master can find the sibling DOs that share its wrapped object.
        /// </summary>
        private HwObjectsContainer m_ObjectContainer = null; //Have the full list of App objects that contains the relay group.

        /// <summary>
        /// Fixed-channel outputs ignore every channel change. On a master, the children are moved
        /// to the scanning channels that follow the new one, so the group stays on consecutive
        /// positions of that list.
        /// </summary>
        public override void SetChannel(int index, int value)
        {
            if (this.HasFixedChannel == false) //cannot change the first-output relay fixed-key of the Failure Relay SWObject
            {
                JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IChannel> channels = this.m_ChannelDeployer.GetScanningChannels(this);
                int iCurrentChannelIndex = -1;
                iCurrentChannelIndex = 0;
                // When the value is not among the scanning channels the loop ends at Count, and
                // the children block is then skipped.
                for (; iCurrentChannelIndex < channels.Count; iCurrentChannelIndex++)
                {
                    if (channels[iCurrentChannelIndex].ChannelNumber == value)
                        break;
                }
                base.SetChannel(index, value);
                // Set channel for all children
                if (this.HasChildren)
                {
                    // A master on the last scanning channel leaves its children where they are,
                    // because no next channel exists.
                    if (iCurrentChannelIndex < (channels.Count-1))
                    {
                        int iChildIndex = index + 1;
                        // Each child gets the following channel, e.g. master on position 2 puts
                        // the children on positions 3, 4, ...; each child then passes its own index to its
                        // own SetChannel.
                        int iNextChannelIndex = iCurrentChannelIndex + 1;
                        foreach (DO oChild in m_ObjectContainer.DOs)
                        {
                            if (oChild.m_wrappedObject == this.m_wrappedObject && oChild.IsChild && iNextChannelIndex < channels.Count)
                            {
                                oChild.SetChannel(iChildIndex++, channels[iNextChannelIndex++].ChannelNumber);
                            }

                        }
                    }
                }
            }
        }

        /// <summary>
        /// Equals the number of mapped channels minus one, so a single-channel output gives 0.
        /// </summary>
        public int CountChildren
        {
            get
            {
                return this.m_wrappedObject.MappedChannels.Count - 1;
            }
        }

        public bool IsMaster
        {
            get
            {
                return (this.MappedChannelIndex == 0);
            }
        }


        // The Relay Group is defined in Definitions_LON.xml SW 5.1 by its SWObject O_FAILREL_ID (Failure Relay Output Device) that has its own fixed channels
        public bool HasFixedChannel
        {
            get
            {
                return (m_wrappedObject as IAppObject).SwID.Equals("O_FAILREL_ID",StringComparison.InvariantCultureIgnoreCase);
            }
        }
        
        // The Dynamic Relay is defined with a SwObj that has more MappedChannels (one master and its children)
        public bool HasChildren
        {
            get
            {
                // Single-channel outputs are neither master-with-children nor child.
                return (this.m_wrappedObject.MappedChannels.Count > 1 && this.MappedChannelIndex == 0);
            }
        }

        // MappedChannelIndex > 0
        public JALBERIO.Utilities.Collections.Generics.IReadOnlyList<DO> Children
        {
            get
            {
                JALBERIO.Utilities.Collections.Generics.IReadOnlyList<DO> oResult = m_ObjectContainer.DOs.FindAll(oDo => oDo.IsChild && oDo.WrappedObject == this.WrappedObject);
                return oResult;
            }
        }

        // MappedChannelIndex == 0
        public DO GetParent()
        {
            return m_ObjectContainer.DOs.Find(oDo => oDo.IsMaster && oDo.WrappedObject == this.WrappedObject);
        }

        public bool IsChild
        {
            get
            {
                return (this.m_wrappedObject.MappedChannels.Count > 1 && this.MappedChannelIndex != 0);
            }
        }

        public bool IsLast
        {
            get
            {
                return (this.m_wrappedObject.MappedChannels.Count == (this.MappedChannelIndex+1));
            }
        }

        /// <summary>
        /// Only digital output channels are valid for this type.
        /// </summary>
        static Predicate<IChannel> s_GetValidChannels = (ch) => (ch.ChannelDirection == eChannelDirection.Output && ch.ChannelType == eChannelType.Digital);

        /// <summary>
        /// Returns null when no channels are passed in.
        /// </summary>
        protected override JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IChannel> pGetValidChannels(JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IChannel> channels)
        {
            JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IChannel> oChannels = null;
            if (channels != null)
            {
                oChannels = channels.FindAll(s_GetValidChannels);
            }
            return oChannels;
        }

        /// <summary>
        /// The container is kept so the master and its children can find each other later.
        /// </summary>
        public DO(ChannelsDeployer oChDeployer, eObjectLocalization oLocalization, string sDevice, IHwObject oWrappedObject, int mappedChannelIndex, HwObjectsContainer oObjContainer)
            : base(oChDeployer, oLocalization, sDevice, oWrappedObject, mappedChannelIndex, eObjectType.DO)
        {
            this.m_ObjectContainer = oObjContainer;
        }





    }
}
