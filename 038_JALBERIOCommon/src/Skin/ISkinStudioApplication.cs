/*
 * Bundles the skin tokens, the skin profile and a flag for skin compatibility.
 */
using System;

namespace JALBERIO.Common.Skin
{
    public interface ISkinStudioApplication
    {
        ISkinStudioTokens Tokens { get; }

        ISkinProfile Profile { get; }

        Boolean IsSkinCompatible { get; }
    }
}
