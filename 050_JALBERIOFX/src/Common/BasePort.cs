/*
 * Holds the description of a device port, namely its name, direction, channel count and channel
 * type, all exposed read-only after construction.
 */
using System;

using JALBERIO.Common.Items;
using JALBERIO.Common.Devices;

namespace JALBERIO.FX.Common
{
    [Serializable]
    public abstract class BasePort
    {
        private string msName;
        private short mshNumChannel;
        /// <summary>
        /// Not set in this class; it keeps its default unless a derived class assigns it.
        /// </summary>
        protected eChannelType m_ChannelType;
        protected eDirection m_Direction = eDirection.Undefined;
        /// <summary>
        /// This constructor leaves the direction Undefined, while the one taking only a direction
        /// leaves the channel count at 0.
        /// </summary>
        public BasePort(string name, short numCh)
        {
            msName = name;
            mshNumChannel = numCh;
        }

        public BasePort(string name, eDirection direction)
        {
            msName = name;
            m_Direction = direction;
        }

        public BasePort(string name, eDirection direction, short numChannel)
        {
            msName = name;
            m_Direction = direction;
            mshNumChannel = numChannel;
        }
        
        public string Name
        {
            get { return msName; }
        }

        public eDirection Direction
        {
            get { return m_Direction; }
        }

        public short NumChannel
        {
            get { return mshNumChannel; }
        }

        public eChannelType Type
        {
            get
            {
                return m_ChannelType;
            }
        }
    }
}
