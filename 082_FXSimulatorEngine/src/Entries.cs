using System;
using System.Threading;
using JALBERIO.FX;
using JALBERIO.Common.Collections;

namespace FXSimulatorEngine
{
    #region Inputs

    /// <summary>
    /// A value waiting to be written into the core: its index and raw bytes.
    /// </summary>
    public abstract class InputBase
    {
        private ushort m_Index;
        private byte[] m_RawValue;

        protected InputBase(ushort index, byte[] rawValue)
        {
            m_Index = index;
            m_RawValue = rawValue;
        }

        public ushort Index
        {
            get { return m_Index; }
        }

        public byte[] RawValue
        {
            get { return m_RawValue; }
        }
    }

    /// <summary>
    /// A variable (NV or CP) to write.
    /// </summary>
    public class InputEntry : InputBase
    {
        private eVarType m_VarType;

        public InputEntry(ushort index, eVarType varType, byte[] rawValue) : base(index, rawValue)
        {
            m_VarType = varType;
        }

        public eVarType VarType
        {
            get { return m_VarType; }
        }
    }

    /// <summary>
    /// A hardware input channel to write.
    /// </summary>
    public class HwInputEntry : InputBase
    {
        private ePortType m_PortType;

        public HwInputEntry(ushort index, ePortType portType, byte[] rawValue) : base(index, rawValue)
        {
            m_PortType = portType;
        }

        public ePortType PortType
        {
            get { return m_PortType; }
        }
    }

    /// <summary>
    /// A channel of an extension module (XTXP) to write.
    /// </summary>
    public class XTXPInputEntry : HwInputEntry
    {
        private byte m_XTXPAddress;
        private short m_ChannelAddress;

        public XTXPInputEntry(ushort index, ePortType portType, byte[] rawValue, byte xtxpAddress, short channelAddress)
            : base(index, portType, rawValue)
        {
            m_XTXPAddress = xtxpAddress;
            m_ChannelAddress = channelAddress;
        }

        public byte XTXP_Address
        {
            get { return m_XTXPAddress; }
        }

        public ushort Channel_Address
        {
            get { return (ushort)m_ChannelAddress; }
        }
    }

    /// <summary>
    /// Pending writes of one core; callers hold mtWriteMtx around every change.
    /// </summary>
    public class InputEntries : SyncronizedCollection
    {
        public Mutex mtWriteMtx = new Mutex();

        public void Add(InputBase entry)
        {
            this.InnerList.Add(entry);
        }

        public InputBase Item(int index)
        {
            return (InputBase)this.InnerList[index];
        }
    }

    public class HwInputEntries : InputEntries
    {
    }

    #endregion

    #region Outputs

    /// <summary>
    /// A watched value of the core: the buffer the core reads into, the copy of the last reading
    /// and the flags the watchers and the dispatcher share.
    /// </summary>
    public abstract class Outputbase
    {
        private ushort m_Index;
        public byte[] rwbVarValue;
        private byte[] m_LastValue;
        private ePriority m_Priority = ePriority.Initialized;
        private bool m_Changed;

        protected Outputbase(ushort index, int size)
        {
            m_Index = index;
            rwbVarValue = new byte[size];
        }

        public ushort Index
        {
            get { return m_Index; }
        }

        public ePriority Priority
        {
            get { return m_Priority; }
            set { m_Priority = value; }
        }

        /// <summary>
        /// Set when a reading is to be reported; the dispatcher clears it once it has.
        /// </summary>
        public bool Changed
        {
            get { return m_Changed; }
            set { m_Changed = value; }
        }

        /// <summary>
        /// Compares the last reading with the one before, keeps it and sets Changed when they
        /// differ.
        /// </summary>
        public bool IsChanged()
        {
            bool changed = m_LastValue == null || m_LastValue.Length != rwbVarValue.Length;
            for (int i = 0; !changed && i < rwbVarValue.Length; i++)
                changed = m_LastValue[i] != rwbVarValue[i];
            m_LastValue = (byte[])rwbVarValue.Clone();
            if (changed)
                m_Changed = true;
            return changed;
        }
    }

    /// <summary>
    /// A watched variable (read as an NV).
    /// </summary>
    public class OutputEntry : Outputbase
    {
        private eVarType m_ItemType = eVarType.NV;

        public OutputEntry(ushort index, ushort size) : base(index, size)
        {
        }

        public eVarType ItemType
        {
            get { return m_ItemType; }
        }
    }

    /// <summary>
    /// A watched hardware output; the dispatcher sizes it 4 bytes for an analog channel, 1 for a
    /// digital one.
    /// </summary>
    public class HwOutputEntry : Outputbase
    {
        public HwOutputEntry(ushort index, uint size) : base(index, (int)size)
        {
        }

        public ePortType PortType
        {
            get { return rwbVarValue.Length == 1 ? ePortType.Digital : ePortType.Analog; }
        }
    }

    /// <summary>
    /// A watched channel of an extension module (XTXP).
    /// </summary>
    public class XTXPOutputEntry : HwOutputEntry
    {
        private byte m_XTXPAddress;
        private ushort m_ChannelAddress;

        public XTXPOutputEntry(ushort index, uint size, byte xtxpAddress, ushort channelAddress) : base(index, size)
        {
            m_XTXPAddress = xtxpAddress;
            m_ChannelAddress = channelAddress;
        }

        public byte XTXP_Address
        {
            get { return m_XTXPAddress; }
        }

        public ushort Channel_Address
        {
            get { return m_ChannelAddress; }
        }
    }

    /// <summary>
    /// A watched range of an object's record in a firmware database.
    /// </summary>
    public class ObjOutWritableEntry : Outputbase
    {
        private ushort m_Offset;
        private ushort m_Size;
        private eFWDBType m_FwType;

        public ObjOutWritableEntry(ushort index, ushort offset, ushort size, eFWDBType dbType) : base(index, size)
        {
            m_Offset = offset;
            m_Size = size;
            m_FwType = dbType;
        }

        public ushort Offx
        {
            get { return m_Offset; }
        }

        public ushort Size
        {
            get { return m_Size; }
        }

        public eFWDBType FwType
        {
            get { return m_FwType; }
        }
    }

    /// <summary>
    /// Watched values of one core; callers hold mtWatchListMtx around every change.
    /// </summary>
    public class WatchListBase : SyncronizedCollection
    {
        public Mutex mtWatchListMtx = new Mutex();

        public void Add(Outputbase entry)
        {
            this.InnerList.Add(entry);
        }

        public void Remove(Outputbase entry)
        {
            this.InnerList.Remove(entry);
        }

        /// <summary>
        /// Puts the entry first, marked Firable, so the next watcher cycle serves it at once.
        /// </summary>
        public void AddHighPriority(Outputbase entry)
        {
            entry.Priority = ePriority.Firable;
            this.InnerList.Remove(entry);
            this.InnerList.Insert(0, entry);
        }
    }

    public class OutputEntries : WatchListBase
    {
    }

    public class HwOutputEntries : WatchListBase
    {
    }

    #endregion
}
