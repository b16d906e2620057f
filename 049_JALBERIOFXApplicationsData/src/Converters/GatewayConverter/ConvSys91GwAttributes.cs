/*
 * Holds one Sys91 point's attributes keyed by Key; they are built only from enabled XML items, and
 * merging adds the missing ones.
 */
using System.Xml;

using JALBERIO.Utilities;

namespace JALBERIO.FX.Applications.Data.Converters.GatewayConverter
{
	internal class ConvSys91GwAttributes : ConvBaseGwAttributes
	{
		internal ConvSys91GwAttributes(IConvGwPoint oGwPoint)
			: base(oGwPoint)
		{
		}

		public override void Build(XmlNode oXmlNode)
		{
			// In the Sys91 case, let all attributes into the XML. Only keep enabled attributes.
			XmlNodeList oXmlNodeAttributes = oXmlNode.SelectNodes("Item[Enable=\"1\"]");
			foreach (XmlNode oXmlNodeAttribute in oXmlNodeAttributes)
			{ 
				IConvGwAttribute oGwAttribute = new ConvSys91GwAttribute(oXmlNodeAttribute, m_oGwPoint);
				m_oDictAttributes.Add(oGwAttribute.Key, oGwAttribute);
			}
		}

		public override void Merge(IConvGwAttributes oGwAttributes)
		{
			foreach (IConvGwAttribute oGwAttribute in oGwAttributes)
			{
				IConvGwAttribute oMyAttribute = GetItem(oGwAttribute.Key);

				// Attributes already present are left unchanged, whatever the incoming one holds.
				if (oMyAttribute == null)
				{
					m_oDictAttributes.Add(oGwAttribute.Key, oGwAttribute);
				}
			}
		}
	}
}
