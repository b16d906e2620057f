using JALBERIO.FX.Devices.Gateway;

namespace JALBERIO.FX.UI.Gateway
{
    /// <summary>
    /// A device attribute bound to a gateway object in the objects preview.
    /// </summary>
    public class GwObjectPVItem
    {
        private string m_strName;
        private BindingTypes m_eBindingType;

        public GwObjectPVItem(string strName, BindingTypes eBindingType)
        {
            m_strName = strName;
            m_eBindingType = eBindingType;
        }

        public BindingTypes BindingType
        {
            get { return m_eBindingType; }
        }

        public override string ToString()
        {
            return m_strName;
        }
    }
}
