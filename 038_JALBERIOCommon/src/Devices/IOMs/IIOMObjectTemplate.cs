/*
 * An IOM object template with a SwId and a numeric Id, plus a read-only list of the object names
 * it can replace.
 */
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.Common.Devices.IOMs
{
    public interface IIOMObjectTemplate
    {
        string SwId { get; }

        int Id { get; }

        IReadOnlyList<string> ReplaceableObjects { get; }
    }
}
