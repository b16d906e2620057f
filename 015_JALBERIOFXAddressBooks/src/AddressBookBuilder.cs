/*
 * Turns an XML address-book element into an AddressBook made of Group and Contact objects.
 * BuildAddressBook walks the element's children once. A top-level Contact element goes into a
 * pseudo group with index 0 and key G0, which always sits first in the list. Each Group element
 * becomes a new Group, numbered from 1 in document order. Every contact element is parsed by
 * pBuildContact, which maps each property's ServiceID through pGetServiceType and asks the
 * TypeBuilderEx for a type by name. The type builder is kept in a field by BuildAddressBook, so
 * pBuildContact only works during a build call.
 */
using System.Collections.Generic;
using System.IO;
using System.Xml;
using JALBERIO.Common.AddressBook;
using JALBERIO.Common.Services;
using JALBERIO.Common.Types;
using JALBERIO.FX.Types;

namespace JALBERIO.FX.AddressBooks
{
    public class AddressBookBuilder
    {
        //------------------------------------------------------------------------------
        #region Defines

        private const string XML_ELEM_ADD_BOOK_CONTACT          = "Contact";
        private const string XML_ELEM_ADD_BOOK_GROUP            = "Group";
        private const string XML_ELEM_ADD_BOOK_GROUP_KEY        = "Key";
        private const string XML_ELEM_ADD_BOOK_PROPERTIES       = "Properties";
        private const string XML_ELEM_ADD_BOOK_PROPERTY         = "Property";
        private const string XML_ELEM_ADD_BOOK_CONTACT_NAME     = "Name";
        private const string XML_ELEM_ADD_BOOK_CONTACT_KEY      = "Key";
        private const string XML_ELEM_ADD_BOOK_SERVICE_ID       = "ServiceID";
        private const string XML_ELEM_ADD_BOOK_ADDRESS          = "Address";

        //The Contacts (not inside a group)
        //are placed in a pseudo group on build.
        //The value below is the index used. 
        //(G0 is used to generate the actual key)
        private const int   ALONE_GROUP_INDEX = 0;
        /// <summary>
        /// Key of the pseudo group. A Group element in the XML with key G0 would share it, and
        /// AddressBook.GetGroup returns the first match, which is the pseudo group.
        /// </summary>
        private const string ALONE_GROUP_KEY = "G0";

        //Some fixed definitions...
        private const string FAX_SERVICE_ID = "F2";
        /// <summary>
        /// Service IDs read from a property's ServiceID element. pGetServiceType compares them
        /// case-sensitively to pick the eServiceType.
        /// </summary>
        private const string MAIL_SERVICE_ID = "F3";
        private const string SMS_SERVICE_ID = "F4";
        private const string WEB_SERVICE_ID = "F5";
        private const string PRINTER_SERVICE_ID = "F6";

        #endregion Defines

        /// <summary>
        /// Set at the start of every BuildAddressBook call and read by pBuildContact. A later build
        /// on the same instance replaces it.
        /// </summary>
        private TypeBuilderEx moTypeBuilder;

        //------------------------------------------------------------------------------
        #region Constructor

        public AddressBookBuilder()
        {

        }

        #endregion Constructor

        public AddressBook BuildAddressBook(XmlElement el, TypeBuilderEx typeBuilder)
        {
            // Real groups are numbered from 1 because index 0 belongs to the pseudo group. For
            // children Contact, Group A, Contact, Group B, the result is [G0 holding two contacts,
            // A with index 1, B with index 2].
            int idx = 1;
            List<IContact> aloneContacts = new List<IContact>();
            moTypeBuilder = typeBuilder;
            
            // The pseudo group stores the aloneContacts list itself, so later adds through
            // aloneGroup.Contacts land in that list. SetContacts must run before Contacts is used,
            // or Contacts returns null.
            Group aloneGroup = new Group(ALONE_GROUP_INDEX, ALONE_GROUP_KEY);
            aloneGroup.SetContacts(aloneContacts);
            
            List<IGroup> groups = new List<IGroup>();
            //Put the group that contains the Contacts that is not members of a group
            //in the beginning of the list
            groups.Add(aloneGroup);

            //Iterate the addresses given
            foreach (XmlNode node in el.ChildNodes)
            {
                // Only comments are skipped here. Whitespace and other nodes fall through, match
                // neither element name and are ignored as well.
                if (node.NodeType != XmlNodeType.Comment)
                {
                    string sNodeName = node.Name;

                    if (string.Compare(sNodeName, XML_ELEM_ADD_BOOK_CONTACT) == 0)
                    {
                        //Contact that do not below to any group..
                        //..placed in the "alone group"
                        Contact c = pBuildContact(node);
                        aloneGroup.Contacts.Add(c);

                    }
                    else if (string.Compare(sNodeName, XML_ELEM_ADD_BOOK_GROUP) == 0)
                    {
                        // A Group element must have a Key child whose first child is a text node.
                        // The key is not checked for uniqueness.
                        string sKey = node.SelectSingleNode(XML_ELEM_ADD_BOOK_GROUP_KEY).FirstChild.Value;
                        Group grp = new Group(idx, sKey);
                        idx += 1;
                        List<IContact> contacts = new List<IContact>();
                        
                        // Only Contact children are collected. The Key child and any other element
                        // fail the name test and are passed over.
                        foreach (XmlNode childNode in node.ChildNodes)
                        {
                            if (string.Compare(childNode.Name, XML_ELEM_ADD_BOOK_CONTACT) == 0)
                            {
                                Contact c = pBuildContact(childNode);
                                contacts.Add(c);
                            }
                        }
                        grp.SetContacts(contacts);
                        groups.Add(grp);
                    }
                }
            }
            return new AddressBook(groups);
        }

        /// <summary>
        /// Builds one Contact from a Contact element. Name and Key come from the text of those
        /// children, and every non-comment child of Properties yields one ContactProperty, in
        /// document order. A missing Name or Key element leaves that value null.
        /// </summary>
        private Contact pBuildContact(XmlNode contactNode)
        {
            Contact contact;
            List<IContactProperty> properties = new List<IContactProperty>();
            ContactProperty cp;

            string      sName = null;
            string      sAddress = null;
            string      sKey = null;
            string      sID = null;

            foreach (XmlNode childNode in contactNode.ChildNodes)
            {
                if (childNode.NodeType != XmlNodeType.Comment)
                {
                    string sNodeName = childNode.Name;
                    
                    // Element names are compared case-sensitively, so a lowercase name element is
                    // not recognized. Each recognized element needs a child node, or FirstChild is
                    // null and reading its Value throws.
                    if (string.Compare(sNodeName, XML_ELEM_ADD_BOOK_CONTACT_NAME) == 0)
                        sName = childNode.FirstChild.Value;
                    else if (string.Compare(sNodeName, XML_ELEM_ADD_BOOK_CONTACT_KEY) == 0)
                        sKey = childNode.FirstChild.Value;
                    else if (string.Compare(sNodeName, XML_ELEM_ADD_BOOK_PROPERTIES) == 0)
                    {
                        //Load all properties for this contact
                        foreach (XmlNode subNode in childNode.ChildNodes)
                        {
                            if (subNode.NodeType != XmlNodeType.Comment)
                            {
                                // Each property element is read through its ServiceID and Address
                                // children. Any other children are ignored.
                                foreach (XmlNode propertyNode in subNode.ChildNodes)
                                {
                                    sNodeName = propertyNode.Name;
                                    if (string.Compare(sNodeName, XML_ELEM_ADD_BOOK_SERVICE_ID) == 0)
                                        sID = propertyNode.FirstChild.Value;
                                    else if (string.Compare(sNodeName, XML_ELEM_ADD_BOOK_ADDRESS) == 0)
                                        sAddress = propertyNode.FirstChild.Value;
                                }

                                eServiceType eServiceType = pGetServiceType(sID);

                                // Picks the type name for the property. The default name here is
                                // kept for Web, Printer and any unmatched service. Email gets its
                                // own name, and Sms and Fax share one.
                                string sType = "SNVT_4002";
                                switch (eServiceType)
                                {
                                    case eServiceType.Email:
                                        {
                                            sType = "SNVT_4021";
                                            break;
                                        }
                                    case eServiceType.Sms:
                                    case eServiceType.Fax:
                                        {
                                            sType = "SNVT_4004";
                                            break;
                                        }
                                }

                                cp = new ContactProperty(eServiceType, sAddress, moTypeBuilder.Build(sType));
                                properties.Add(cp);
                            }

                        }
                    }
                }
            }

            // The contact's own type uses the same name whatever its properties are. The key is
            // set after construction because the constructor takes none.
            contact = new Contact(sName, properties, moTypeBuilder.Build("SNVT_4002"));
            contact.SetContactKey(sKey);

            return contact;
        }

        /// <summary>
        /// Maps a ServiceID string to an eServiceType by exact, case-sensitive comparison against
        /// the five fixed IDs.
        /// </summary>
        private eServiceType pGetServiceType(string serviceID)
        {
            // An unmatched or null ID leaves the default value of eServiceType, the member whose
            // underlying value is zero.
            eServiceType eRet = new eServiceType();
            if (string.Compare(serviceID, FAX_SERVICE_ID) == 0)
                eRet = eServiceType.Fax;
            else if (string.Compare(serviceID, MAIL_SERVICE_ID) == 0)
                eRet = eServiceType.Email;
            else if (string.Compare(serviceID, SMS_SERVICE_ID) == 0)
                eRet = eServiceType.Sms;
            else if (string.Compare(serviceID, WEB_SERVICE_ID) == 0)
                eRet = eServiceType.Web;
            else if (string.Compare(serviceID, PRINTER_SERVICE_ID) == 0)
                eRet = eServiceType.Printer;
            return eRet;
        }
    }
}
