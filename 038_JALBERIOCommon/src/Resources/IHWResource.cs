/*
 * Describes a hardware communication resource by ID, name and type, with a baud-rate parameter, a
 * float export ID and its parameter set.
 */
using System;

using JALBERIO.Common.Services;

namespace JALBERIO.Common.Resources
{
    public interface IHWResource
    {

        string Id { get; }

        string Name { get; }


        eResourceType Type { get; }

        JALBERIO.Common.Services.IParameter BoudRate { get; }

        float ExportID { get; }



        JALBERIO.Common.Services.IParameters Parameters { get; }
    }
}
