/*
 * A serializable group that owns its own contact list and takes its name from its index, so index
 * 3 gives the name "Group3". It finds contacts by key through a Finder and reports whether any
 * contact has a non-empty address for a service.
 */
using System;
using JALBERIO.Common.AddressBook;
using System.Collections.Generic;

namespace JALBERIO.FX.AddressBook
{
    [Serializable]
    public class Group : IGroup
    {
        /// <summary>
        /// The list is created here and exposed through Contacts, so contacts are added through
        /// that property.
        /// </summary>
        private List<IContact> m_oContactList = new List<IContact>();
        private int m_nIndex;
        private string m_strKey;

        public Group(int index,string key)
        {
            m_nIndex = index;
            m_strKey = key;
        }
        #region IGroup Methods
        public int Index
        {
            get
            {
                return m_nIndex;
            }
        }
        public string Key
        {
            get { return m_strKey; }
        }
		public string Name
        {
            get { return "Group" + m_nIndex; }
        }
        public IList<IContact> Contacts
        {
            get { return m_oContactList; }
        }
        #endregion
        public IContact GetContact(string key)
         {
             Finder find = new Finder(key);
             return m_oContactList.Find(find.ContactWithSameKey);
         }

        /// <summary>
        /// Returns true at the first contact that has a property for the service with a non-null,
        /// non-empty address. A property whose address is null, as the factory leaves it, does not
        /// count.
        /// </summary>
        public bool UsesService(Common.Services.eServiceType eService)
         {
             // The foreach casts each item to Contact, so an IContact of any other class throws
             // InvalidCastException.
             foreach (Contact oContact in m_oContactList)
             {
                 IContactProperty oProp = oContact.GetProperty(eService);
                 if (oProp != null && !string.IsNullOrEmpty(oProp.Address))
                 {
                     return true;
                 }
             }
             return false;  
        }
     }
 }
