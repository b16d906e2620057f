/*
 * Read-only view of an address book: its groups, a phone-number total, a contact count per service
 * type, and lookup of a group by key.
 */
using System.Collections.Generic;
using JALBERIO.Common.Services;
using JALBERIO.Utilities;

namespace JALBERIO.Common.AddressBook
{
	public interface IAddressBook
	{
        IList<IGroup> Groups { get; }
		int NumberOfPhoneNumbers { get; }

        int GetNumberOfContacts(eServiceType type);

		
		IGroup GetGroup(string key);
	}
}
