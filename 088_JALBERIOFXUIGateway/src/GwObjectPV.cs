namespace JALBERIO.FX.UI.Gateway
{
    /// <summary>
    /// A gateway object of the objects preview: "Object 1", "Object 2"...
    /// </summary>
    public class GwObjectPV
    {
        private string m_strName;
        private int m_nIndex;

        public GwObjectPV(string strName, int nIndex)
        {
            m_strName = strName;
            m_nIndex = nIndex;
        }

        public override string ToString()
        {
            return m_strName + " " + m_nIndex;
        }
    }
}
