using JALBERIO.FX.Devices.Gateway;

namespace JALBERIO.FX.UI.Gateway
{
    /// <summary>
    /// The inputs, outputs or attributes of a gateway object in the objects preview.
    /// </summary>
    public class GWObjectPVItems
    {
        private BindingTypes m_eBindingType;

        public GWObjectPVItems(BindingTypes eBindingType)
        {
            m_eBindingType = eBindingType;
        }

        public BindingTypes BindingType
        {
            get { return m_eBindingType; }
        }

        public override string ToString()
        {
            return m_eBindingType.ToString() + "s";
        }
    }
}
