/*
 * Extends the common element header for container elements with a description attribute taken from
 * the element. The base header is built first, and the attribute is then added to that same
 * element.
 */
namespace JALBERIO.FX.Applications.Data.Serializers
{
	using System.Xml;

	using JALBERIO.Common.Macro;
	using JALBERIO.Utilities.Xml;

	public class ApdContainerElementHeaderSerializer : ApdAppElementHeaderSerializer
	{
		public ApdContainerElementHeaderSerializer() { }

		public ApdContainerElementHeaderSerializer(string defaultName) : base(defaultName) { }

		public override XmlElement Serialize(XmlDocument destDoc, IApplicationElement oAppElement)
		{
			XmlElement oAppElementHeaderEl = base.Serialize(destDoc, oAppElement);
			destDoc.AddAttribute(oAppElementHeaderEl, ApdContainerElementHeaderSerializer.XML_ATTR_APPELEMENT_DESCRIPTION, oAppElement.Description);
			return oAppElementHeaderEl;
		}
	}
}
