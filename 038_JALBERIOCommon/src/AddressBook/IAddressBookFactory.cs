/*
 * Factory contract, marked with the Factory attribute, that builds the address book pieces: the
 * book itself, a group by index, a contact tied to a device, and a contact property for one
 * service and address.
 */
using System;
using JALBERIO.Common.Services;
using JALBERIO.Common.Devices;
using JALBERIO.Utilities.Attributes;

namespace JALBERIO.Common.AddressBook
{
    [Factory()]
    public interface IAddressBookFactory
    {
        IAddressBook CreateAddressBook();
        IGroup CreateGroup(int nIndex);
        IContact CreateContact(string strKey, String strName, IDevice oDevice);
        IContactProperty CreateContactProperty(eServiceType ServiceType, String strAddress);
    }
}
