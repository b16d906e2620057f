/*
 * Contract for one service address of a contact, with its service and property type and a global
 * key; Address and ExportIndex can be set.
 */
using System;
using JALBERIO.Common.Services;
using JALBERIO.Common.Types;

namespace JALBERIO.Common.AddressBook
{
    public interface IContactProperty
    {
        IType Type { get; }
        Int16 ExportIndex { get; set; }

        eServiceType ServiceType { get; }
        string Address { get; set; }
        String DisplayReference{ get;}
        ePropertyType PropertyType { get; }
        String GlobalKey { get; }
    }
}
