/*
 * Describes one Iom extension module object. The base is built with an empty name, the SWID id,
 * the "Extension Modules" text, a fixed dimension and the EXTMOD block type. This class keeps the
 * device address and application ID given at construction. It also holds a settable device key,
 * subtype, object number and last-on-device flag, which IomObjectManager.Build fills from XML
 * attributes.
 */
using System;
using JALBERIO.FX;
using JALBERIO.Common.Utilities;
using JALBERIO.FX.BALComponents;
using JALBERIO.Common.Types;


namespace JALBERIO.FX.Objects.Iom
{
    public class IomObject : NativeObject
    {
        #region Constants

        const string SWID = "O_Iom_id";
        private const string IomINFO_FILE = "IomInfo.xml";
        private const string IomCONFIG_NODE = "IomInfo/IomConfig";

        #endregion

        #region Fields

        int m_nInputLimit;
        int m_nAttributeLimit;
        int m_nOutputLimit;
        string m_strDeviceSubType;
        int m_nIomObjNumber;
        string m_strDeviceKey;
        string m_strAddress;
        string m_strApplicationID;
        bool m_isLast;

        #endregion

        /// <summary>
        /// A new object counts as the last one on its device until IsLast is changed. Build sets
        /// IsLast to false when IsLastOnDev parses to anything other than 1.
        /// </summary>
        public IomObject(string strAddress, string strApplicationID)
            : base("", "", null, SWID, "Extension Modules", new JALBERIO.FX.Common.FwDimension(0, 0, 0, 8), (short)FunctionBlockType.EXTMOD)
        {
            m_strAddress = strAddress;
            m_strApplicationID = strApplicationID;
            m_isLast = true;
        }


        #region Properties

        public string DeviceKey
        {
            get { return m_strDeviceKey; }
            set { m_strDeviceKey = value; }
        }

        public string DevSubType
        {
            get { return m_strDeviceSubType; }
            set { m_strDeviceSubType = value; }
        }

        /// <summary>
        /// Build fills this from the IomObjectID attribute. GetIomObjectsXmlStream does not write
        /// it; it writes the object's position in the collection instead.
        /// </summary>
        public Int32 IomObjNumber
        {
            get { return m_nIomObjNumber; }
            set { m_nIomObjNumber = value; }
        }

        public bool IsLast
        {
            get
            {
                return m_isLast;
            }
            set
            {
                m_isLast = value;
            }
        }


        public string DeviceAddress
        {
            get { return m_strAddress; }
        }

        public string ApplicationId
        {
            get { return m_strApplicationID; }
        }
        #endregion
    }

}
