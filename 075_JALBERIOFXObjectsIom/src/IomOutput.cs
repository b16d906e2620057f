/*
 * Represents an output of an Iom object. It keeps a logical address, a factor taken from its type,
 * connection and writable flags, a flag passed in as isAoo, and its offset and absolute index
 * among object outputs. Everything except BitSet is fixed at construction. IomObjectManager
 * creates outputs from XML and writes the offset, index and BitSet back out.
 */
using System;
using JALBERIO.FX;
using JALBERIO.FX.Types;
using JALBERIO.Common.Types;


namespace JALBERIO.FX.Objects.Iom
{
    public class IomOutput : Output
    {
        string _logicalAddress;
        string _factor;
        short m_nBitSet;
        bool _isAoo;
        bool m_bIsConnected;
        int _outputObjOffset;
        int _absoluteObjIndex;
        bool _isWritable;
      
        /// <summary>
        /// objIdx is stored as OutputObjOffset and absIndex as AbsoluteObjIndex. The factor is the
        /// type's factor converted with Convert.ToInt32 and kept as text, as in IomInput.
        /// </summary>
        public IomOutput(string strName, JALBERIO.Common.Types.Type oSnvtType, string logicalAddress, bool isConnectd, bool isAoo, bool isWritable, int objIdx, int absIndex)
            : base(strName, oSnvtType, true)
        {
            m_bIsConnected = isConnectd;
            _factor = Convert.ToInt32(oSnvtType.TypeInfo.Factor).ToString();
            _logicalAddress = logicalAddress;
            _isAoo = isAoo;
            _outputObjOffset = objIdx;
            _absoluteObjIndex = absIndex;
            _isWritable = isWritable;
        }

        #region Properties

        /// <summary>
        /// Assigned after construction, and only when the XML carries a BitSet. Otherwise it stays
        /// 0, though GetIomObjectsXmlStream still writes it.
        /// </summary>
        public short BitSet
        {
            get { return m_nBitSet; }
            set { m_nBitSet = value; }
        }

        public string LogicalAddress
        {
            get { return _logicalAddress; }
        }

        public string Factor
        {
            get { return _factor; }
        }

        public bool IsAoo
        {
            get 
            {
                return _isAoo;
            }
        }  

        public bool IsWritable
        {
            get
            {
                return _isWritable;
            }
        }

        /// <summary>
        /// Build reads this from ObjOffset and GetIomObjectsXmlStream writes it back under the same
        /// key.
        /// </summary>
        public int OutputObjOffset
        {
            get 
            {
                return _outputObjOffset;
            }
        }
        public int AbsoluteObjIndex
        {
            get
            {
                return _absoluteObjIndex;
            }
        }

        public bool IsConnected
        {
            get { return m_bIsConnected; }
        }
        #endregion
    }
}
