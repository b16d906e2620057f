/*
 * IOMode is the base for read and write modes, each built from one XML node that carries an ID and
 * a Description attribute. ReadMode and WriteMode differ only in how they translate the numeric ID
 * into eMode. They use the constants of the matching registry class, and any ID with no case of
 * its own falls back to eMode.Init. The base class also implements IN2InOutMode by casting its own
 * eMode result. ToString shows the description.
 */
using System.Xml;

using JALBERIO.Common.Items;

namespace JALBERIO.FX.Devices.Gateway
{
    public abstract class IOMode : JALBERIO.Common.Devices.Gateway.IN2InOutMode
    {
        #region Protected Fields

        protected int    m_nID;
        protected string m_strDescription;

        #endregion Protected Fields

        #region Public Constructors

        /// <summary>
        /// A missing attribute makes the XmlAttributeCollection indexer return null, so .Value
        /// throws. A non-numeric ID makes int.Parse throw.
        /// </summary>
        public IOMode(XmlNode oXmlNode)
        {
            m_nID = int.Parse(oXmlNode.Attributes["ID"].Value);
            m_strDescription = oXmlNode.Attributes["Description"].Value;
        }

        #endregion Public Constructors

        #region Public Properties

        public int ID
        {
            get
            {
                return m_nID;
            }
        }

        public string Description
        {
            get
            {
                return m_strDescription;
            }
        }
        #endregion Public Properties

        #region Public Methods

        public override string ToString()
        {
            return m_strDescription;
        }

        /// <summary>
        /// Each subclass maps m_nID onto eMode with its own table.
        /// </summary>
        public abstract eMode ToEnum();

        /// <summary>
        /// eMode and eN2PollMode number the poll modes alike.
        /// </summary>
        eN2PollMode JALBERIO.Common.Devices.Gateway.IN2InOutMode.ToEnum()
        {
            return (eN2PollMode)ToEnum();
        }

        #endregion Public Methods
    }

    #region ReadMode Class

    public class ReadMode : IOMode
    {
        #region Public Constructors

        public ReadMode(XmlNode oXmlNode)
            : base(oXmlNode)
        {
        }

        #endregion Public Constructors

        #region Public Methods

        /// <summary>
        /// Maps 1 to Cos, 2 to Slow and 3 to Fast. Any other ID, for example 0 or 7, returns the
        /// starting value eMode.Init.
        /// </summary>
        public override eMode ToEnum()
        {
            eMode eReadMode = eMode.Init;

            switch (m_nID)
            {
                case ReadModes.K_COS_READING:
                    eReadMode = eMode.Cos;
                    break;
                case ReadModes.K_SLOW_POLL:
                    eReadMode = eMode.Slow;
                    break;
                case ReadModes.K_FAST_POLL:
                    eReadMode = eMode.Fast;
                    break;
            }

            return eReadMode;
        }

        #endregion Public Methods
    }

    #endregion ReadMode Class

    #region WriteMode Class

    public class WriteMode : IOMode
    {
        #region Public Constructors

        public WriteMode(XmlNode oXmlNode)
            : base(oXmlNode)
        {
        }

        #endregion Public Constructors

        #region Public Methods

        /// <summary>
        /// Maps 0 to Init, 1 to Change, 2 to Slow and 3 to Fast. Unknown IDs also end up as Init,
        /// because that is the starting value.
        /// </summary>
        public override eMode ToEnum()
        {
            eMode eWriteMode = eMode.Init;

            switch (m_nID)
            {
                case WriteModes.K_ON_INIT:
                    eWriteMode = eMode.Init;
                    break;
                case WriteModes.K_ON_VALUE_CHANGE:
                    eWriteMode = eMode.Change;
                    break;
                case WriteModes.K_SLOW_WRITE:
                    eWriteMode = eMode.Slow;
                    break;
                case WriteModes.K_FAST_WRITE:
                    eWriteMode = eMode.Fast;
                    break;
            }

            return eWriteMode;
        }
        #endregion Public Methods
    }

    #endregion WriteMode Class
}
