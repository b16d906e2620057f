/*
 * Describes a service by ID, name, type and priority, with an editable default message and its
 * parameter set.
 */
using System;

namespace JALBERIO.Common.Services
{
    public interface IService
    {
        string Id { get; }
        string Name { get; }
        string DefaultMessage { get; set; }
        short DefaultPriority { get; }
        bool CanBeUsedByContacts { get; }
        eServiceType Type { get; }
        IParameters Parameters { get; }

    }

}
