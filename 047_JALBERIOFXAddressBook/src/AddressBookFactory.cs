/*
 * Builds the address book objects: an empty book holding one group, contacts whose properties come
 * from a device's supported services, typed contact properties, and keyed groups.
 * CreateAddressBook relies on CreateGroup, and CreateContact relies on CreateContactProperty to
 * return a ContactProperty. The type objects come from the TypeBuilder singleton, chosen by string
 * keys.
 */
using JALBERIO.Common.AddressBook;
using System;
using System.Collections.Generic;
using JALBERIO.Common.Devices;
using JALBERIO.Common.Services;
using JALBERIO.Common.Types;


namespace JALBERIO.FX.AddressBook
{
    public class AddressBookFactory : IAddressBookFactory
    {
        #region IAddressBook Factory Methods
        /// <summary>
        /// Create an empty Addressbook containing one group
        /// </summary>
        /// <returns></returns>
        public IAddressBook CreateAddressBook()
        {
            // The book starts with an empty list and gets one group with index 0, so its key is
            // "G0".
            IAddressBook oAddressBook = new AddressBook(new List<IGroup>());
            IGroup oGroup = CreateGroup(0);
            oAddressBook.Groups.Add(oGroup);
            return oAddressBook;
        }
        #endregion
        #region IContact Factory Methods
        /// <summary>
        /// Only Phone, Email and Browser services become properties; every other service type is
        /// skipped. Each property starts with a null address.
        /// </summary>
        public IContact CreateContact(string strKey,string strName, IDevice oDevice)
        {
            List<IContactProperty> properties = new List<IContactProperty>();
            
            foreach (IService service in oDevice.SupportedServices)
            {
                switch (service.Type)
                {
                    case eServiceType.Phone:
                    case eServiceType.Email:
                    case eServiceType.Browser:
                        IContactProperty property = CreateContactProperty(service.Type, null);
                        (property as ContactProperty).GlobalKey = "A\\"+ strKey + "\\" + service.Id;
                        properties.Add(property);
                        break;
                    default:
                        break;
                }
            }
            return new Contact(strKey,strName, properties, TypeBuilder.GetInstance().Build("4002"));
        }
        /// <summary>
        /// Email maps to type key "4021", and Phone or Browser to "4004". Every other service type
        /// keeps the default "4002".
        /// </summary>
        public IContactProperty CreateContactProperty(eServiceType ServiceType, string strAddress)
        {
            string sTypeKey = "4002";
            switch (ServiceType)
            {
                case eServiceType.Email:
                    sTypeKey = "4021";
                    break;
                case eServiceType.Phone:
                case eServiceType.Browser:
                    sTypeKey = "4004";
                    break;
                default:
                    break;
            }
            return new ContactProperty(ServiceType, strAddress, TypeBuilder.GetInstance().Build(sTypeKey));
        }
        #endregion
        #region IAddressBook Contents Factory Methods
        /// <summary>
        /// Index 2 gives key "G2", and Group derives the name "Group2" from the same index.
        /// </summary>
        public IGroup CreateGroup(int nIndex)
        {
            string key = "G" + nIndex.ToString();
            return new Group(nIndex,key);
        }

        #endregion
    }
}
