/*
 * Holds one search value and exposes predicate methods for List.Find. Its string constructor
 * serves key lookups for groups and contacts, and its service-type constructor serves property
 * lookups by service.
 */
using JALBERIO.Common.AddressBook;
using System;
using JALBERIO.Common.Services;

namespace JALBERIO.FX.AddressBook
{
    [Serializable]
   internal class Finder
    {
        private string m_strCriteria;
       private eServiceType m_serviceType;
       public Finder(string strCriteria)
       {
           m_strCriteria = strCriteria;
       }

       public Finder(eServiceType serviceType)
       {
           m_serviceType = serviceType;
       }

        public bool GroupWithSameKey(IGroup grp)
        {
            // The string == operator compares by ordinal and is case-sensitive, so "g0" does not
            // match "G0".
            return grp.Key == m_strCriteria;
		}

        public bool ContactWithSameKey(IContact contact)
        {
            return contact.Key == m_strCriteria;
        }

        public bool PropertyWithSameKey(IContactProperty prop)
        {
            return prop.ServiceType == m_serviceType;
        }
    }
}
