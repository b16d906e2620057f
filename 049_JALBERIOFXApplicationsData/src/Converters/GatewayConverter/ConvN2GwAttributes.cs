/*
 * Holds one N2 gateway point's attributes keyed by attribute Key, filled from XML and merged from
 * another set by enabling.
 */
using System.Xml;

namespace JALBERIO.FX.Applications.Data.Converters.GatewayConverter
{
	internal class ConvN2GwAttributes : ConvBaseGwAttributes
	{
		internal ConvN2GwAttributes(IConvGwPoint oGwPoint)
			: base(oGwPoint)
		{
            m_oGwPoint = oGwPoint;
		}

		#region Overriden methods

		public override string ToString()
		{
			return m_oDictAttributes.Count.ToString();
		}
		#region Public methods

		public override void Build(XmlNode oXmlNode)
		{
			// Every child becomes an attribute, enabled or not; a repeated Key makes
			// Dictionary.Add throw ArgumentException.
			foreach (XmlNode oXmlNodeAttribute in oXmlNode.ChildNodes)
			{
                IConvGwAttribute oGwAttribute = new ConvN2GwAttribute(oXmlNodeAttribute, m_oGwPoint);
				m_oDictAttributes.Add(oGwAttribute.Key, oGwAttribute);
			}
		}

		public override void Merge(IConvGwAttributes oGwAttributes)
		{
			foreach (IConvGwAttribute oGwAttribute in oGwAttributes)
			{
				IConvGwAttribute oMyAttribute = GetItem(oGwAttribute.Key);

				// Merging only turns attributes on: an enabled incoming attribute enables its
				// match here, and a disabled one leaves it as is. Each incoming Key is expected to
				// exist in this set.
				if (oGwAttribute.Enabled)
				{
					oMyAttribute.Enabled = oGwAttribute.Enabled;
				}
			}
		}
		#endregion
		#endregion
	}
}
