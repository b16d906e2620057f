/*
 * Turns an application's address book into an "AddressBook" XML element, or returns null when
 * there is nothing worth writing. Serialize walks the groups. Contacts of the group keyed "G0" go
 * straight under the root, and contacts of any other group go under a "Group" child added to the
 * root. Each contact is handed to pSerializeContact, which adds a Contact node with a Name and a
 * Properties list. The root is made with destDoc.CreateElement and returned without being appended
 * to destDoc.
 */
using System.Xml;

using JALBERIO.Utilities.Xml;

using JALBERIO.Common;
using JALBERIO.Common.AddressBook;
using JALBERIO.Common.Application;
using JALBERIO.Common.Items;

namespace JALBERIO.FX.Applications.Data.Serializers
{
    public class ApdAddressBookSerializer
    {
        public XmlElement Serialize(XmlDocument destDoc, IApplication oApplication)
        {
            IAddressBook oAddressBook = oApplication.AddressBook;
            if (oAddressBook == null)
            {
                return null;
            }

            // No Contact? => Don't serialize
            if ((oAddressBook.Groups.Count == 1)
                && ((oAddressBook.Groups[0].Contacts == null) || (oAddressBook.Groups[0].Contacts.Count == 0) ) )
            {
                return null;
            }  

            // Create AddressBook XmlElement
            XmlElement oAddressBookEl = destDoc.CreateElement("AddressBook");            
            XmlNode oGroupNode;
            foreach(IGroup oGroup in oAddressBook.Groups)
            {
                oGroupNode = null;
                // "G0" is compared ordinally and case-sensitively. Its contacts get no wrapping
                // element, so they appear as direct children of AddressBook.
                if(oGroup.Key == "G0")
                {
                    // Default group
                    oGroupNode = oAddressBookEl;
                }
                else
                {
                    oGroupNode = XmlUtility.AddNode(destDoc,oAddressBookEl, "Group");
                }

                // Serialize Group Contacts
                foreach(IContact oContact in oGroup.Contacts)
                {
                    pSerializeContact(oGroupNode, oContact);
                }
            }
            return oAddressBookEl;
        }

        private void pSerializeContact(XmlNode oParentNode, IContact oContact)
        {            
            // The new nodes are created in the parent's owner document, so they belong to the same
            // document as the parent. For nodes built from Serialize this is destDoc.
            XmlDocument oDataDocument = oParentNode.OwnerDocument;
            
            // Serialize contact              
            XmlNode oContactNode = XmlUtility.AddNode(oDataDocument, oParentNode,"Contact");
            XmlNode oNameNode = XmlUtility.AddNode(oDataDocument, oContactNode,"Name");
            oNameNode.InnerText = oContact.Name;

            // Properties is added even when no property has an address, so every contact has both
            // a Name and a Properties child.
            XmlNode oContactRootPropNode = XmlUtility.AddNode(oDataDocument,oContactNode,"Properties");
            XmlNode oPropertyNode, oPropertyServiceNode, oPropertyAddressNode;
            foreach(IContactProperty oProperty in oContact.Properties)
            {
                // Properties with a null or empty Address are dropped entirely, including their
                // service type.
                if (!string.IsNullOrEmpty(oProperty.Address))
                {
                    oPropertyNode = XmlUtility.AddNode(oDataDocument,oContactRootPropNode,"Property");    
                    oPropertyServiceNode = XmlUtility.AddNode(oDataDocument,oPropertyNode,"ServiceID");
                    oPropertyAddressNode = XmlUtility.AddNode(oDataDocument,oPropertyNode,"Address");
                    // ServiceID holds the text that Converter.GetServiceID returns for the
                    // property's ServiceType.
                    oPropertyServiceNode.InnerText = Converter.GetServiceID( oProperty.ServiceType);
                    oPropertyAddressNode.InnerText = oProperty.Address;                                        
                }
            }           
        }
    }
}
