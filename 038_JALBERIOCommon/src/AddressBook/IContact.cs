/*
 * Contract for one address-book contact: type, name, key, display reference and export state, plus
 * its list of per-service properties and a lookup by service type. ExportIndex is the only member
 * that can be set.
 */
using System;
using System.Collections.Generic;
using JALBERIO.Common;
using JALBERIO.Common.Services;
using JALBERIO.Common.Types;
using JALBERIO.Utilities;

namespace JALBERIO.Common.AddressBook
{
    public interface IContact
    {
        IType Type { get; }
        string Name { get; }
        String Key { get; }
        bool IsExported { get; }
        IList<IContactProperty> Properties { get; }
        Int16 ExportIndex { get; set; }
        String DisplayReference { get; }

        IContactProperty GetProperty(eServiceType seviceType);
    }
}
