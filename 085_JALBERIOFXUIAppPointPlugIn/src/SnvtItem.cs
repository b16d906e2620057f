using System;
using System.Text;
using JALBERIO.FX.Profiles;

namespace JALBERIO.FX.UI.AppPointPlugIn
{
    /// <summary>
    /// This class wraps up a snvt item
    /// </summary>
    public class SnvtItem
    {
        private string m_strID = null;
        private string m_strDex = null;

        /// <summary>
        /// Constructor
        /// </summary>
        public SnvtItem(string strID)
        {
            m_strID = strID;
            // The type is resolved once, here, so Dex stays fixed for this item even if the
            // builder's mapping changes later.
            JALBERIO.Common.Types.Type type = AppPointPlugInSvr.GetInstance().TypeBuilder.Build(strID);
            StringBuilder strType = new StringBuilder(type.ToString());
            // Replace removes every occurrence, not only a leading prefix. For example,
            // "SNVT_temp_p" becomes "temp_p". A name with no known prefix is kept unchanged.
            strType.Replace("SNVT_", "");
            strType.Replace("MT_8_", "");
            strType.Replace("UNVT_", "");

            m_strDex = strType.ToString();
        }

        /// <summary>
        /// Querys the ID
        /// </summary>
        public string ID
        {
            get { return m_strID; }
        }

        /// <summary>
        /// Querys the DEX
        /// </summary>
        public string Dex
        {
            get { return m_strDex; }
        }

        /// <summary>
        /// The DEX, shown in the type cell and its list where they read the item's text rather than its DisplayMember
        /// </summary>
        public override string ToString()
        {
            return m_strDex;
        }
    }
}
