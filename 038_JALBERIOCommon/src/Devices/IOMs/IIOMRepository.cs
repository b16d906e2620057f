/*
 * Exposes a read-only list of the IOM models the program supports.
 */
using JALBERIO.Utilities.Attributes;
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.Common.Devices.IOMs
{
    public interface IIOMRepository
    {
        IReadOnlyList<IIOMModel> SupportedIOMs { get; }
    }
}
