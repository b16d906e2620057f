/*
 * Wraps the application's address book in a Services_Area element. The address book serializer
 * runs only when AddressBook is non-null. The method returns null both when there is no address
 * book and when the serializer produces nothing.
 */
using System.Xml;
using JALBERIO.Common.Application;
using JALBERIO.FX.Applications.Data.Serializers;
using JALBERIO.Utilities.Xml;

namespace JALBERIO.FX.Applications.Data.Serializers5
{
    public class ApdServicesSerializer : ApdApplicationPartSerializer
    {
        public override XmlElement SerializePart(XmlDocument destDoc, IApplication oApplication)
        {
            XmlElement ret = null;
            XmlElement oAddrEl = null; 

            if (oApplication.AddressBook != null)
            {
                ApdAddressBookSerializer oAddrSer = new ApdAddressBookSerializer();
                oAddrEl = oAddrSer.Serialize(destDoc, oApplication);
            }

            if (oAddrEl != null)
            {
                ret = destDoc.CreateElement("Services_Area");
                XmlUtility.AppendNode(destDoc, ret, oAddrEl);
            }

            return ret;
        }

    }
}
