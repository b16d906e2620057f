using System;
using System.Collections.Generic;
using JALBERIO.Common.AddressBook;
using JALBERIO.Common.Services;

namespace JALBERIO.FX.AddressBooks
{
    /// <summary>
    /// Holds the groups built by AddressBookBuilder; the first entry is the pseudo group of
    /// contacts that belong to no group.
    /// </summary>
    [Serializable]
    public class AddressBook : IAddressBook
    {
        /// <summary>
        /// The list passed in is kept, not copied, so later changes to it show through Groups.
        /// </summary>
        private List<IGroup> moGroups;

        public AddressBook(List<IGroup> groups)
        {
            moGroups = groups;
        }

        public IList<IGroup> Groups
        {
            get { return moGroups; }
        }

        /// <summary>
        /// Counts contacts that have at least one SMS property, not SMS properties; a contact with
        /// two SMS entries counts once.
        /// </summary>
        public int NumberOfPhoneNumbers
        {
            get
            {
                int nrOfPhoneNumbers = 0;

                foreach (IGroup group in Groups)
                {
                    // A group whose contact list was never set throws here, since Contacts would
                    // be null.
                    foreach (IContact contact in group.Contacts)
                    {
                        bool smsPropertyExists = (contact.GetProperty(eServiceType.Sms) != null);
                        if (smsPropertyExists)
                            nrOfPhoneNumbers += 1;
                    }
                }

                return nrOfPhoneNumbers;
            }
        }

        /// <summary>
        /// Counts contacts that have at least one property of the given service.
        /// </summary>
        public int GetNumberOfContacts(eServiceType type)
        {
            int nrOfContacts = 0;

            foreach (IGroup group in Groups)
            {
                foreach (IContact contact in group.Contacts)
                {
                    if (contact.GetProperty(type) != null)
                        nrOfContacts += 1;
                }
            }

            return nrOfContacts;
        }

        /// <summary>
        /// Exact, case-sensitive match on Key; returns null when no group matches, and the first
        /// match when keys repeat.
        /// </summary>
        public IGroup GetGroup(string key)
        {
            Finder gFinder = new Finder(key);
            return moGroups.Find(new Predicate<IGroup>(gFinder.GroupWithSameKey));
        }
    }


    //------------------------------------------------------------------------------
    #region Finder helper class

    /// <summary>
    /// Class specialized for finding things with a particular string conditions or flags etc
    /// 
    /// </summary>
    internal class Finder
    {
        /// <summary>
        /// Only one of these is set, depending on the constructor used; the other keeps its
        /// default.
        /// </summary>
        private string m_strCriteria;
        private eServiceType m_serviceType;


        /// <summary>
        /// Constructor that takes a string a criteria
        /// In this case it uses the name in the container .
        /// (Notice that when  you do a search, the particular instance is getting passed
        /// to the delegate method when it assigns true or false... meaning that this is the
        /// reason why we do not need to supply the object itself to this constructor,
        /// to the contrary we need to assign ourselves some string.)
        /// </summary>
        /// <param name="strCriteria">The string to look for.</param>
        public Finder(string strCriteria)
        {
            m_strCriteria = strCriteria;
        }

        /// <summary>
        /// Constructor that takes an eServiceType as criteria.
        /// </summary>
        /// <param name="serviceType">The service type to look for.</param>
        public Finder(eServiceType serviceType)
        {
            m_serviceType = serviceType;
        }

        /// <summary>
        /// Method which is "called back" during the search,
        /// in fact, during the "evaluation" of each member involved
        /// in the search(), which is part of the List class.
        /// This is the one using the delegate
        /// </summary>
        /// <param name="grp">Instance of JalberioGroup, which gets passed into with all its member for us for comparison.</param>
        public bool GroupWithSameKey(IGroup grp)
        {
            // string.Compare with default culture rules, so "g1" and "G1" differ; a null Key
            // matches only a null criteria.
            return (string.Compare(grp.Key, m_strCriteria) == 0);
        }

        /// <summary>
        /// Same as above, but for contacts.
        /// </summary>
        public bool ContactWithSameKey(IContact contact)
        {
            return (string.Compare(contact.Key, m_strCriteria) == 0);
        }

        /// <summary>
        /// Same as above, but with ServiceType.
        /// </summary>
        public bool PropertyWithSameKey(IContactProperty prop)
        {
            // When built from a string, m_serviceType stays at the enum default, so this predicate
            // would match properties of that default type.
            return (prop.ServiceType == m_serviceType);
        }
    }

    #endregion Finder helper class
}
