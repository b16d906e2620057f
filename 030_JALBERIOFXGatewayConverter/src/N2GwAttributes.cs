/*
 * Holds a gateway point's attributes, built one per child XML node, and combines them with another
 * set by turning on the attributes that are enabled there.
 */
using System.Xml;
using JALBERIO.FX.Devices.Gateway;

namespace JALBERIO.FX.GatewayConverter
{
    internal class N2GwAttributes : BaseGwAttributes
    {
        internal N2GwAttributes(IGwPoint oGwPoint)
            : base(oGwPoint)
        {
            m_oGwPoint = oGwPoint;
        }

        public override string ToString()
        {
            return m_oDictAttributes.Count.ToString();
        }

        public override void Build(XmlNode oXmlNode)
        {
            foreach (XmlNode oSubNode in oXmlNode.ChildNodes)
            {
                IGwAttribute oGwAttributeNew = new N2GwAttribute(oSubNode, m_oGwPoint);
                m_oDictAttributes.Add(oGwAttributeNew.Key, oGwAttributeNew);
            }
        }

        /// <summary>
        /// Merge only ever sets Enabled to true: an enabled source attribute enables the matching
        /// one here, and a disabled one leaves it unchanged.
        /// </summary>
        public override void Merge(IGwAttributes oGwAttributes)
        {
            foreach (IGwAttribute oGwAttributeSrc in oGwAttributes)
            {
                IGwAttribute oGwAttributeDst = GetItem(oGwAttributeSrc.Key);

                if (oGwAttributeSrc.Enabled)
                {
                    oGwAttributeDst.Enabled = oGwAttributeSrc.Enabled;
                }
            }
        }
    }
}
