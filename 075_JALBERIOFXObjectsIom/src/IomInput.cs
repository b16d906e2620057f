/*
 * Represents an input of an Iom object: its link reference text, logical address, type, permanent
 * flag, connection flag and bit set. The constructor derives Factor from the type's factor. It
 * also decodes the link reference from hex and copies the bytes into the start of the base FWInfo
 * raw buffer. All values are fixed at construction and exposed read-only, except BitSet, which can
 * be set later.
 */
using System;
using System.Collections.Generic;
using JALBERIO.FX;
using JALBERIO.Common.Types;
using StdType = JALBERIO.Common.Types.Type;

namespace JALBERIO.FX.Objects.Iom
{
    public class IomInput : Input
    {
        string m_strReference;
        string _factor;
        string _logicalAddress;
        StdType _SNVTType;
        string m_strLinkRef;
        short m_nBitSet;
        bool m_bIsConnected;
        bool _isPermanent;   

        public IomInput(string strName, string strLinkReference, string logicalAddress, bool bIsConnected, StdType SNVTType, bool isPermanent)
            : base(strName, true, "", false, new FWInfo(JALBERIO.Common.Objects.eFwDBType.CDB, 3, 0), false)
        {
            // The type's factor is converted with Convert.ToInt32 and kept as text.
            _factor = Convert.ToInt32(SNVTType.TypeInfo.Factor).ToString();
            _logicalAddress = logicalAddress;
            _isPermanent = isPermanent;
            _SNVTType = SNVTType;

            if (m_strLinkRef != "")
            {
                m_strLinkRef = strLinkReference;
                // The decoded bytes are written from offset 0 of FWInfo.Raw. That buffer must be
                // at least as long as the decoded link reference, or CopyTo throws.
                ExportManager.HexToByte(strLinkReference).CopyTo(FWInfo.Raw, 0);
            }

            m_bIsConnected = bIsConnected;
        }

        #region Properties

        public bool IsPermanent
        {
            get { return _isPermanent; }
        }

        public string LinkReference
        {
            get { return m_strLinkRef; }
            set { throw new Exception("The method or operation is not implemented"); }
        }

        /// <summary>
        /// GetIomObjectsXmlStream writes this value for an input only when it is nonzero.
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

        public bool IsConnected
        {
            get { return m_bIsConnected; }
        }

        public StdType Type
        {
            get { return _SNVTType; }
        }

        #endregion

    }
}
