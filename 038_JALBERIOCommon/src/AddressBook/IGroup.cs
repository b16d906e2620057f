/*
 * Contract for an indexed, keyed group of contacts that reports whether it uses a service and
 * finds a contact by key.
 */
using System;
using System.Collections.Generic;
using JALBERIO.Common.Services;
using JALBERIO.Utilities;

namespace JALBERIO.Common.AddressBook
{
    public interface IGroup
    {
        int Index { get; }
        String Key { get; }
        String Name { get; }
        IList<IContact> Contacts { get; }

        bool UsesService(eServiceType eService);

        IContact GetContact(String key);
    }
}
