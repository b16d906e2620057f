
/*
 * A skin profile is the read-only list of skin items it holds.
 */
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.Common.Skin
{
    public interface ISkinProfile
    {
        IReadOnlyList<ISkinItem> SkinItems { get; }
    }
}
