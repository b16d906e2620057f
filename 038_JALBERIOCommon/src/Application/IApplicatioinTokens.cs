/*
 * Declares one read-only application token string; ISkinStudioTokens extends it with more tokens.
 */
using JALBERIO.Common.Types;
using JALBERIO.Common.Utilities;

namespace JALBERIO.Common.Application
{
    public interface IApplicatioinTokens
    {
        #region Properties
        string ApplicationToken { get; }
        #endregion
    }
}
