/*
 * Extends the application tokens with strings for the application profile and for the N2, LON and
 * BACnet protocols.
 */
using System;

using JALBERIO.Common.Application;

namespace JALBERIO.Common.Skin
{
    public interface ISkinStudioTokens : IApplicationTokens
    {
        String ApplicationProfileToken { get; }
        String N2Token { get; }
        String LONToken { get; }
        String BACnetToken { get; }
    }
}
