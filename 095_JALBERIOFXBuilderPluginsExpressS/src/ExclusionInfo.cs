/*
 * Holds one excluded device/IOM pairing together with the text giving the reason it was excluded;
 * the constructor sets both, and the properties let either be replaced later.
 */
using JALBERIO.FXBuilder.Plugins.Express.Server.IOM;
using JALBERIO.FXBuilder.Plugins.Express.Server.Filters;

namespace JALBERIO.FXBuilder.Plugins.Express.Server
{
    public class ExclusionInfo : IExclusionInfo
    {
        DeviceIOMCouple m_Device;

        public DeviceIOMCouple DeviceIOMCouple
        {
            get { return m_Device; }
            set { m_Device = value; }
        }

        private string m_exclusionReason;

        public string ExclusionReason
        {
            get { return m_exclusionReason; }
            set { m_exclusionReason = value; }
        }

        /// <summary>
        /// Stores the arguments as given without checking them.
        /// </summary>
        public ExclusionInfo(DeviceIOMCouple oDevice, string reason)
        {
            m_Device = oDevice;
            m_exclusionReason = reason;
        }
    }
}
