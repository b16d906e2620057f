/*
 * Holds one gateway point: its short name, Dex text, item number, region and direction, plus the
 * list of attributes the factory builds for it. Whether the point counts as selected is not stored
 * but worked out on each read from its attributes, so selecting or clearing an attribute changes
 * the point at once. Item number and region can be changed after construction through UpdatePoint;
 * the other identity fields are fixed.
 */
using System;
using System.Collections.Generic;
using JALBERIO.Common.Devices.Gateway;
using JALBERIO.Common.Items;
using JALBERIO.Utilities.Converters;

namespace JALBERIO.FX.Devices.Gateway
{
    [Serializable]
    class GatewayDevPoint : IGatewayDevPoint
    {
        private string m_strDex;
        private string m_strShortName;
        private string m_strRegionID;
        private string m_strItemNum;
        private IList<IGatewayDevAttribute> m_oGwAttribList;
        private IGatewayDevice m_oGatewayDevice;
        /// <summary>
        /// Starts as Undefined; the PRN factory path sets it from the profile before building
        /// attributes, because default binding selection reads it.
        /// </summary>
        private eDirection m_eDirection;

        internal GatewayDevPoint(IGatewayDevice oGwDevice, string strShortName, string strDex, string strItemNum, string strRegionID)
        {
            m_oGatewayDevice = oGwDevice;
            m_strShortName = strShortName;
            m_strDex = strDex;
            m_strRegionID = strRegionID;
            m_strItemNum = strItemNum;
            m_eDirection = eDirection.Undefined;
        }

        public string ShortName
        {
            get { return m_strShortName; }
        }

        public string Description
        {
            get { return m_strDex; }
        }

        public IList<IGatewayDevAttribute> Attributes
        {
            get { return m_oGwAttribList; }
            set { m_oGwAttribList = value; }
        }

        public IGatewayDevice GwDevice
        {
            get { return m_oGatewayDevice; }
        }

        public string Region
        {
            get { return m_strRegionID; }
        }

        /// <summary>
        /// True when at least one attribute is selected; it is computed on each read and never
        /// cached.
        /// </summary>
        public bool Selected
        {
            get
            {
                return pIsSomeAttributeSelected();
            }
        }

        public eDirection Direction
        {
            get { return m_eDirection; }
            set { m_eDirection = value; }
        }

        public string ItemNumber
        {
            get { return m_strItemNum; }
        }

        /// <summary>
        /// The item number is always replaced, even by null, while a null region keeps the current
        /// one.
        /// </summary>
        internal void UpdatePoint(string strItemNumber, string strRegion)
        {
            m_strItemNum = strItemNumber;
            if (strRegion != null)
            {
                m_strRegionID = strRegion;
            }
        }

        private bool pIsSomeAttributeSelected()
        {
            if (Attributes == null)
            {
                return false;
            }
            foreach (IGatewayDevAttribute oGwAttribute in Attributes)
            {
                if (oGwAttribute.Selected)
                {
                    return true;
                }
            }
            return false;
        }


        public override string ToString()
        {
            return m_strDex;
        }
    }
}
