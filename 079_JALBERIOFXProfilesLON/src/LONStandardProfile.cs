/*
 * Holds three strings for a standard profile: an ID, the ShortDex text and an XML file name. The
 * constructor sets them and the properties can change them later, and ToString shows only the
 * ShortDex.
 */
namespace JALBERIO.FX.Profiles.LON
{
    using System;

    [Serializable]
    public class LONStandardProfile : JALBERIO.Common.Network.LON.ILONStandardProfile
    {
        private string m_strID;
        private string m_strShortDex;
        private string m_strXmlFile;

        #region Constructor
        public LONStandardProfile(string strID, string strShortDex, string strXmlFile)
        {
            m_strID = strID;
            m_strShortDex = strShortDex;
            m_strXmlFile = strXmlFile;
        }
        #endregion

        #region Properties
        public string ID
        {
            set { m_strID = value; }
            get { return m_strID; }
        }

        public string ShortDex
        {
            set { m_strShortDex = value; }
            get { return m_strShortDex; }
        }

        public string XmlFile
        {
            set { m_strXmlFile = value; }
            get { return m_strXmlFile; }
        }
        #endregion

        #region Methods
        /// <summary>
        /// Anything that shows this object through ToString displays ShortDex, or null if that was
        /// set to null.
        /// </summary>
        public override string ToString()
        {
            return m_strShortDex;
        }
        #endregion
    }
}
