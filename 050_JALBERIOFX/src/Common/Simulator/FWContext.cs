/*
 * Describes items identified by an index on a device, for the simulator. FWContext holds the base
 * index, the device index and an optional direction. Derived classes add a database offset, size
 * and kind, a channel type, a variable storage type, or channel address data. CompareTo only tests
 * for equality: it returns 0 when the compared fields match, 1 when they differ, and -1 when the
 * other object is not of the comparing class, so it gives no ordering for sorting.
 */
using System;
using JALBERIO.Common.Items;
using JALBERIO.Common.Objects;
using JALBERIO.Common.Devices;

namespace JALBERIO.FX.Common.Simulator
{
    /// <summary>
    /// Context of all variables, which have an index in FW.
    /// </summary>
    public class FWContext : ISimulableContext, IComparable
    {
        #region members
        private byte _btDevIndex;
        private ushort _ushIndex;
        private eDirection _eDirection;
        #endregion

        #region constructor
        /// <summary>
        /// Leaves Direction at the enum's default value.
        /// </summary>
        public FWContext(ushort index, byte devIndex)
        {
            _ushIndex = index;
            _btDevIndex = devIndex;
        }

        public FWContext(ushort index, byte devIndex, eDirection dir)
        {
            _ushIndex = index;
            _btDevIndex = devIndex;
            _eDirection = dir;
        }
        #endregion

        #region public member RO
        public byte DeviceIndex
        {
            get { return _btDevIndex; }
        }

        public int BaseIndex
        {
            get { return _ushIndex; }
        }

        public eDirection Direction
        {
            get { return _eDirection; }
        }
        #endregion

        /// <summary>
        /// Matches on base index and device index only; direction is ignored.
        /// </summary>
        public virtual int CompareTo(object oObj)
        {
            if (oObj is FWContext) 
            {
                FWContext oContext = (FWContext)oObj;
                // Base indexes are compared over the full unsigned 16-bit range.
                if ((oContext.BaseIndex == BaseIndex) &&
                    (oContext.DeviceIndex == DeviceIndex))
                {
                    return 0;
                }
                else
                {
                    return 1;
                }
            }
            else
            {
                return -1;
            }
        }
    }

    /// <summary>
    /// Context of item, which have an DB index in FW.
    /// </summary>
    public class FWObjectItemDesc : FWContext
    {
        #region members
        private eFwDBType _eDBType;
        private ushort _ushOffset;
        private ushort _ushSize;
        #endregion
        

        #region public methods

        #region IComparable Members
        /// <summary>
        /// Adds an offset check on top of the base match; Size and DBType are not compared. A plain
        /// FWContext argument yields -1 here, whereas that FWContext comparing against this object
        /// returns 0 when the indexes match, so the result depends on which object calls.
        /// </summary>
        public override int CompareTo(object oObj)
        {
            if (oObj is FWObjectItemDesc)
            {
                FWObjectItemDesc oFWObj = (FWObjectItemDesc)oObj;
                if (base.CompareTo(oObj) == 0)
                {
                    if ((oFWObj.Offset == Offset))
                    {
                        return 0;
                    }
                    else
                    {
                        return 1;
                    }
                }
                else
                {
                    return 1;
                }
            }
            else
            {
                return -1;
            }
        }
        #endregion

        #endregion

        #region constructor
        public FWObjectItemDesc(ushort index, byte devIndex, eDirection dir,
            ushort offset, ushort size, eFwDBType dbType):base(index, devIndex, dir)
        {
            _eDBType = dbType;
            _ushOffset = offset;
            _ushSize = size;
        }
        #endregion

        #region public member RO
        public ushort Offset
        {
            get { return _ushOffset; }
        }
        public ushort Size
        {
            get { return _ushSize; }
        }
        public eFwDBType DBType
        {
            get { return _eDBType; }
        }
        #endregion
    }

    /// <summary>
    /// Context of signal, which have an index in FW.
    /// </summary>
    public class FWSignalDesc : FWContext
    {
        #region members
        private eChannelType _ePortType;
        #endregion

        #region constructor
        public FWSignalDesc(ushort index, byte devIndex, eDirection dir, eChannelType portType)
            :base(index, devIndex, dir)
        {
            _ePortType = portType;
        }
        #endregion


        #region public member RO
        public eChannelType PortType
        {
            get { return _ePortType; }
        }
        #endregion

    }

    /// <summary>
    /// Context of variable, which have an index in FW.
    /// </summary>
    public class FWVariableDesc : FWContext
    {
        #region members
        private eStorageType _eVarType;
        #endregion

        #region constructor
        /// <summary>
        /// Leaves VarType at the enum's default value.
        /// </summary>
        public FWVariableDesc(ushort index, byte devIndex, eDirection dir)
            : base(index, devIndex, dir){}

        public FWVariableDesc(ushort index, byte devIndex, eDirection dir, eStorageType varType)
            : base(index, devIndex, dir)
        {
            _eVarType = varType;
        }
        #endregion

        #region public member RO
        public eStorageType VarType
        {
            get { return _eVarType; }
        }
        #endregion
    }

    public class FW_XTXP_SignalDesc : FWContext
    {
        private eChannelType _ePortType;
        private byte _numXTXPObjs;
        private short _chAddr;

        /// <summary>
        /// channelAddr is cast to short, keeping its low 16 bits, so 70000 becomes 4464.
        /// </summary>
        public FW_XTXP_SignalDesc(ushort index, byte devIndex, eDirection dir, eChannelType portType, byte numXTXP, int channelAddr)
            : base(index, devIndex, dir)
        {
            _ePortType = portType;
            _numXTXPObjs = numXTXP;
            _chAddr = (short)channelAddr;
        }

        public eChannelType PortType
        {
            get { return _ePortType; }
        }

        /// <summary>
        /// Returns the value passed as numXTXP.
        /// </summary>
        public byte XTXP_Address
        {
            get { return _numXTXPObjs; }
        }

        public short Channel_Address
        {
            get { return _chAddr; }
        }
    }
}
