/*
 * Exposes what is needed to build an application from a template: the main .apx path, an ApdToSync
 * path and the skin file paths.
 */
using JALBERIO.FX.Interop.ExpressPlusLoader.ApplicationSelector.UI.Engine;

namespace JALBERIO.FX.Interop.ExpressPlusLoader.ApplicationSelector
{
    public interface IApplicationFromTemplateResult : IApplicationSelectorResult
    {
        string ApxFile { get; }
        string ApdToSync { get; }
        string[] SkinFiles { get; }
    }
}
