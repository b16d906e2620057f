/*
 * Describes one named, indexed item. Its displayable flag is fixed at construction, and its
 * connected flag starts false and can only be turned on through SetConnected.
 */
using System;

namespace JALBERIO.FX.Applications.Data.Converters.GatewayConverter
{
    internal class ConvObjectItem
    {
        string m_strName;
        bool m_bIsDisplayable;
        bool m_bIsConnected;
        /// <summary>
        /// The -1 default never survives, as both constructors assign the index.
        /// </summary>
        int m_nIndex = -1;

        /// <summary>
        /// Leaves IsDisplayable false.
        /// </summary>
        internal ConvObjectItem(string strName, int nIndex)
        {
            m_strName = strName;
            m_nIndex = nIndex;
        }

        internal ConvObjectItem(string strName, int nIndex, bool bIsDisplayable)
        {
            m_strName = strName;
            m_nIndex = nIndex;
            m_bIsDisplayable = bIsDisplayable;
        }

        #region Properties

        internal bool IsDisplayable
        {
            get { return m_bIsDisplayable; }
        }

        internal string Name
        {
            get { return m_strName; }
        }

        internal int Index
        {
            get { return m_nIndex; }
        }

        #endregion

        #region Properties

        internal bool IsConnected
        {
            get { return m_bIsConnected; }
        }

        #endregion

        #region Methods

        /// <summary>
        /// One-way: nothing sets the flag back to false.
        /// </summary>
        internal void SetConnected()
        {
            m_bIsConnected = true;
        }

        #endregion

        #region Overriden methods

        public override string ToString()
        {
            return m_strName;
        }
        #endregion
    }
}
