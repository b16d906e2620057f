/*
 * Contract for the register-template outcome. It has read-only action messages, plus an output
 * path, a protocol support-file count and two documentation flags that callers may set.
 */
using System.Collections.Generic;
using JALBERIO.FX.Interop.ExpressPlusLoader.ApplicationSelector.UI.Engine;

namespace JALBERIO.FX.Interop.ExpressPlusLoader.ApplicationSelector
{
    public interface IAppWizardsSettingsResult : IApplicationSelectorResult
    {
        IEnumerable<string> ActionMessages { get; }
        string OutputPath { get; set; }
        int RequiredProtocolSupportFile { get; set; }
        bool RequiredProtocolDocumentation { get; set; }
        bool RequiredHwIODocumentation { get; set; }
    }
}
