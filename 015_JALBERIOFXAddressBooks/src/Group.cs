/*
 * Holds a numbered group of contacts with a string key. The builder constructs it with an index
 * and a key, then hands it a contact list through SetContacts. That call must happen before
 * Contacts, GetContact or UsesService are used. Name and ToString both derive from the index, so
 * the pseudo group prints as Group0.
 */
using System;
using System.Collections.Generic;
using JALBERIO.Common.AddressBook;
using JALBERIO.Common.Services;

namespace JALBERIO.FX.AddressBooks
{
    [Serializable]
    public class Group : IGroup
    {
        //------------------------------------------------------------------------------
        #region Private members

        private int miIndex;
        private string msKey;
        private List<IContact> moContacts;

        #endregion Private members

        //------------------------------------------------------------------------------
        #region Constructor

        public Group(int index, string key)
        {
            miIndex = index;
            msKey = key;
        }

        #endregion Constructor

        //------------------------------------------------------------------------------
        #region Public methods


        public void SetContacts(IList<IContact> contacts)
        {
            // Stores the caller's list itself. It must be a List<IContact> or the cast throws.
            moContacts = (List<IContact>)contacts;
        }

        public override string ToString()
        {
            return "Group" + miIndex.ToString();
        }
        #endregion Public methods

        //------------------------------------------------------------------------------
        #region properties


        public int Index
        {
            get { return miIndex; }
        }

        public string Key
        {
            get { return msKey; }
        }

        public string Name
        {
            get { return "Group" + miIndex.ToString(); }
        }

        public IList<IContact> Contacts
        {
            get { return moContacts; }
        }

        #endregion properties

        /// <summary>
        /// Returns the first contact whose Key equals the argument by string.Compare, or null.
        /// </summary>
        public IContact GetContact(string key)
        {
            Finder cFinder = new Finder(key);
            return moContacts.Find(new Predicate<IContact>(cFinder.ContactWithSameKey));
        }

        public bool UsesService(eServiceType eService)
        {
            // Each element must be a Contact, or the foreach cast throws. The loop stops at the
            // first contact holding the service.
            foreach (Contact c in moContacts)
                if (c.GetProperty(eService) != null)
                    return true;
            return false;
        }
    }
}
