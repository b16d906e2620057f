/*
 * Event arguments for CFM steps. A base class carries a settable ActionDone flag. One subclass
 * fixes the remote and local display names plus a protocol at construction; the other fixes a
 * selected device couple. ActionDone is the only member a handler can change after construction,
 * so it is how a handler reports back to whoever raised the event.
 */
using System;

namespace JALBERIO.FXBuilder.Plugins.Express.Server
{
    public class CfmEventArgs : EventArgs
    {
        /// <summary>
        /// Stays false until a handler sets it.
        /// </summary>
        private bool m_ActionDone;

        public bool ActionDone
        {
            get
            {
                return m_ActionDone;
            }
            set
            {
                m_ActionDone = value;
            }
        }
    }

    public class CfmInterfaceStepEventArgs : CfmEventArgs
    {
        private string m_RemoteDisplay;
        private string m_LocalDisplay;
        private string m_Protocol;

        /// <summary>
        /// The arguments are stored as given without any check, so any of them may be null.
        /// </summary>
        public CfmInterfaceStepEventArgs(string remoteDisplay, string localDisplay, string protocol)
        {
            m_RemoteDisplay = remoteDisplay;
            m_LocalDisplay = localDisplay;
            m_Protocol = protocol;
        }

        public string RemoteDisplay
        {
            get
            {
                return m_RemoteDisplay;
            }
        }

        public string LocalDisplay
        {
            get
            {
                return m_LocalDisplay;
            }
        }

        public string Protocol
        {
            get
            {
                return m_Protocol;
            }
        }
    }

    public class CfmTargetDeviceStepEventArgs : CfmEventArgs
    {
        private JALBERIO.FXBuilder.Plugins.Express.Server.IOM.DeviceIOMCouple m_SelectedDevice;

        public CfmTargetDeviceStepEventArgs(JALBERIO.FXBuilder.Plugins.Express.Server.IOM.DeviceIOMCouple oSelectedDevice)
        {
            m_SelectedDevice = oSelectedDevice;
        }

        public JALBERIO.FXBuilder.Plugins.Express.Server.IOM.DeviceIOMCouple SelectedDevice
        {
            get
            {
                return m_SelectedDevice;
            }
        }
    }
}
