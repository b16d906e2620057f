/*
 * Adds the N2Address attribute, converted with ToString, to the common element header for device
 * applications.
 */
namespace JALBERIO.FX.Applications.Data.Serializers
{
	using System.Xml;

	using JALBERIO.Common.Application;
	using JALBERIO.Common.Macro;
	using JALBERIO.Utilities.Xml;

	public class ApdDeviceApplicationHeaderSerializer : ApdAppElementHeaderSerializer
	{
		protected const string XML_ATTR_DEVICEAPPLICATION_N2ADDRESS = "N2Address";
		protected const string XML_ATTR_DEVICEAPPLICATION_IS_MASTER = "IsMaster";

		#region Constructors
		public ApdDeviceApplicationHeaderSerializer(string defaultName) : base(defaultName) { }
		#endregion

		#region Methods
		public override XmlElement Serialize(XmlDocument destDoc, IApplicationElement oAppElement)
		{
			XmlElement  oAppElementHeaderEl = base.Serialize(destDoc, oAppElement);
			// The element must be an IDeviceApplication; any other type throws
			// InvalidCastException here, after the base header has already been built.
			IDeviceApplication oExplodedAppElement = (IDeviceApplication)oAppElement;
			destDoc.AddAttribute(oAppElementHeaderEl, ApdDeviceApplicationHeaderSerializer.XML_ATTR_DEVICEAPPLICATION_N2ADDRESS, oExplodedAppElement.N2Address.ToString());

			return oAppElementHeaderEl;
		}
		#endregion
	}
}
