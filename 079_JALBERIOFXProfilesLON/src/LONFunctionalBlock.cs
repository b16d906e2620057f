/*
 * Holds a functional block's numeric key and name as a serializable, cloneable object whose text
 * form is its name.
 */
using System;
using JALBERIO.Common.Network.LON;
using JALBERIO.Utilities.Cloning;

namespace JALBERIO.FX.Profiles.LON
{
    [Serializable]
    public class LONFunctionalBlock : ILONFunctionalBlock, ICloneable
    {
        private string m_strName;
        private long m_nKey;

        public LONFunctionalBlock()
        {
        }

        public LONFunctionalBlock(long nKey, string strName)
        {
            m_nKey = nKey;
            m_strName = strName;
        }

        public string Name
        {
            get { return m_strName; }
            set { m_strName = value; }
        }

        public long Key
        {
            get { return m_nKey; }
            set { m_nKey = value; }
        }

        #region ICloneable Members

        public object Clone()
        {
            return CloningUtility.Clone<LONFunctionalBlock>(this);
        }

        #endregion

        #region Base Class Overrides

        public override string ToString()
        {
            // Returns null for an instance built with the parameterless constructor and never
            // given a name, so list or combo displays show nothing for it.
            return m_strName;
        }

        #endregion
    }
}
