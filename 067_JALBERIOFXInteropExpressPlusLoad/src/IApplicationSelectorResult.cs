/*
 * Base contract for every selector result: a completion status, and the eTabModel value that names
 * which action the result belongs to.
 */
using JALBERIO.FX.Interop.ExpressPlusLoader.ApplicationSelector.UI.Engine;

namespace JALBERIO.FX.Interop.ExpressPlusLoader.ApplicationSelector
{
    public enum eResultStatus
    {
        Completed, CancelByUser, UnknowError
    }
    public interface IApplicationSelectorResult
    {
        eResultStatus Status { get; }
        eTabModel TabModel { get; }
    }
}
