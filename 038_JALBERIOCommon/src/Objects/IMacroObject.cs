/*
 * An application object holding child application objects.
 */
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.Common.Objects
{
    public interface IMacroObject : IAppObject
    {
        IReadOnlyList<IAppObject> AppObjects
        { get; }
    }
}
