using JALBERIO.Common.Objects;

namespace JALBERIO.Common.Macro
{
    /// <summary>
    /// A native object seen with its macro extensions.
    /// </summary>
    public interface INativeObjectExt : INativeObject, IAppObjectExt
    {
    }
}
