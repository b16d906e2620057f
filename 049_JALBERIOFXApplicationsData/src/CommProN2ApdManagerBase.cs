/*
 * Loads APDs like the base manager, but its builder set adds an N2ProfileBuilder. As a result,
 * pLoadApplicationParts also parses the N2 profile section and DoCreateApplication applies the N2
 * profile it produces.
 */
using JALBERIO.Common.Application;
using JALBERIO.Common.Application.Compiler;
using JALBERIO.Common.Application.Data;
using JALBERIO.FX.Common;
using JALBERIO.FX.Applications.Data;
using System.Xml.XPath;
using System.Security;

namespace JALBERIO.FX.Applications.Data
{
    /// <summary>
    /// Manager providing capabilities to manage APDs (loading/saving)
    /// </summary>
    public class CommProN2ApdManagerBase : CommProApdManagerBase
    {

        /// <summary>
        /// creation of empty builder.
        /// </summary>
        /// <returns>empty builder</returns>
        protected override IUnknownBuilder DoCreateBuilder()
        {
            ICompositeBuilder oCompositeBuilder = new CompositeBuilder();
            new ApplicationHeaderBuilder(oCompositeBuilder);
            new CommProDeviceAppsBuilder(oCompositeBuilder);
            new NetworkProfileBuilder(oCompositeBuilder);
            // This builder is the only difference from the base set; it also enables the N2 branch
            // in DoCreateApplication.
            new N2ProfileBuilder(oCompositeBuilder);
            new FwDatabaseBuilder(oCompositeBuilder);
            return oCompositeBuilder;
        }

    }
}
