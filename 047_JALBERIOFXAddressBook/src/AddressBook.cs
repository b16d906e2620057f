/*
 * Holds an address book as a list of groups that it shares with its callers, counts contacts that
 * offer a given service, and looks groups up by key. Lookups hand a Finder's predicate to
 * List.Find, and counting asks each contact for its property of that service.
 */
using JALBERIO.Common.AddressBook;
using System;
using System.Collections.Generic;

namespace JALBERIO.FX.AddressBook
{
    [Serializable]
    public class AddressBook : IAddressBook
    {
        private List<IGroup> moGroups;

        public AddressBook(List<IGroup> groups)
        {
            // The list is stored as given, not copied, so callers that add through Groups change
            // this book.
            this.moGroups = groups;
        }
        public IList<IGroup> Groups
        {
            get { return moGroups; }
        }

        /// <summary>
        /// A contact counts once if it has any property of the type, even with several, because
        /// GetProperty returns the first match or null.
        /// </summary>
        public int GetNumberOfContacts(JALBERIO.Common.Services.eServiceType type)
        {
            int numberOfPhoneNumbers = 0;
            foreach (var grp in Groups)
            {
                foreach (var contact in grp.Contacts)
                {
                    if (contact.GetProperty(type) != null)
                    {
                        numberOfPhoneNumbers++;
                    }
                }
            }
            return numberOfPhoneNumbers;
        }
        public int NumberOfPhoneNumbers
        {
            get
            {
                return this.GetNumberOfContacts(JALBERIO.Common.Services.eServiceType.Phone);
            }
        }

        /// <summary>
        /// Returns the first group whose Key equals the key exactly, or null when none matches.
        /// </summary>
        public IGroup GetGroup(string key)
        {
            Finder find = new Finder(key);
            return moGroups.Find(find.GroupWithSameKey);
        }
    }

   
}
