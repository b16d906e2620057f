/*
 * A macro object that is itself an IAppObjectExt, holding child IAppObjectExt objects, a device
 * and a settable GUUID string.
 */
using JALBERIO.Common.Items;
using JALBERIO.Common.Objects;
using JALBERIO.Common.Devices;
using JALBERIO.Common.Exceptions;
using JALBERIO.Common.Application;
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.Common.Macro
{
    public interface IMacroObjectExt : IAppObjectExt
    {
        IReadOnlyList<IAppObjectExt> AppObjects
        { get;}

        IBaseDevice Device
        { get;}

        string GUUID { get; set;}
    }
}
