/*
 * Bundles a skin studio application's tokens and its skin profile with a flag for skin
 * compatibility.
 */
using System;
using JALBERIO.Common.Network;
using JALBERIO.Common.SkinStudio;

namespace JALBERIO.Common.SkinStudio
{
    public interface ISkinStudioApplication
    {
        #region	Properties
        ISkinStudioTokens Tokens { get; }
        ISkinProfile Profile { get; }
        Boolean IsSkinCompatible { get; }
        #endregion
    }
}
