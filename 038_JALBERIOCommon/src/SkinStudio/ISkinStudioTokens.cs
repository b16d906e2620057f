/*
 * Adds a profile token and one token each for N2, LON and BACnet to the inherited
 * ApplicationToken.
 */
using JALBERIO.Common.Types;
using JALBERIO.Common.Application;

namespace JALBERIO.Common.SkinStudio
{
    public interface ISkinStudioTokens : IApplicatioinTokens
    {
        #region Properties
        string ApplicationProfileToken { get; }
        string N2Token { get; }
        string LONToken { get; }
        string BACnetToken { get; }        
        #endregion
    }
}
