/*
 * Wraps a protocol command with a default flag and an optional list of master device classes that
 * the command is limited to. Until AddMasterDeviceClassDipendency is first called, the list is
 * null and every class counts as supported. Once any class has been added, only the added classes
 * match.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using JALBERIO.Common.Devices.Gateway;


namespace JALBERIO.FX.Devices.Gateway
{
    internal class N2CmdExtendedInfo : IN2CmdExtendedInfo
    {
        private IN2ProtocolCommand m_oN2Cmd;
        private bool m_bDefault;
        private IList<string> m_oMasterDeviceClassList;

        internal N2CmdExtendedInfo(IN2ProtocolCommand oN2Cmd)
        {
            m_oN2Cmd = oN2Cmd;
        }

        public bool IsDefault
        {
            get { return m_bDefault; }
            set { m_bDefault = value; }
        }

        public IN2ProtocolCommand N2Cmd
        {
            get { return m_oN2Cmd; }
        }

        /// <summary>
        /// Uses case-sensitive string equality, so after "A" is added, "a" returns false.
        /// </summary>
        public bool IsMasterDeviceClassSupported(String strMasterDeviceClass)
        {
            if (m_oMasterDeviceClassList == null)
                return true;

            foreach (String sMast in m_oMasterDeviceClassList)
            {
                if (sMast == strMasterDeviceClass)
                    return true;
            }
            return false;
        }

        #region Internal methods
        internal void AddMasterDeviceClassDipendency(string strDevFwType)
        {
            // Creating the list lazily keeps null meaning "unrestricted". Duplicate entries are
            // ignored by the Contains check.
            if (m_oMasterDeviceClassList == null)
                m_oMasterDeviceClassList = new List<string>();
            if (!m_oMasterDeviceClassList.Contains(strDevFwType))
                m_oMasterDeviceClassList.Add(strDevFwType);
        }

        #endregion
    }
}
