/*
 * Extends IAppObject with a read-only group, instance limit, container level and its
 * IMacroObjectExt container.
 */
using JALBERIO.Common.Objects;
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.Common.Macro
{
    public interface IAppObjectExt : IAppObject
    {
        IMacroObjectExt MacroContainerExt
        { get; }
        string Group { get; }
        int MaxInstances { get; }
        int ContainerLevel { get; }
    }
}
