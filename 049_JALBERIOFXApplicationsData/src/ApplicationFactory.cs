/*
 * Maps each creation request of IApplicationFactory onto an FX concrete type: the application, its
 * header, device application, template, displays container and skin tokens. Each method forwards
 * its arguments unchanged to the matching constructor and returns a new instance. Callers that
 * work only against the interfaces therefore receive FX objects. The class has no fields, so
 * nothing is shared between calls.
 */
using JALBERIO.Common.Application;
using JALBERIO.Common.Devices;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Network;
using JALBERIO.Common.Skin;
using JALBERIO.Common.UoM;

using JALBERIO.FX.Applications;

namespace JALBERIO.FX.Applications.Data
{
    /// <summary>
    /// The [Factory] implementation of IApplicationFactory that FactoryRepository finds in this
    /// assembly: it creates the FX application model the application managers build.
    /// </summary>
    public class ApplicationFactory : IApplicationFactory
    {
        public IApplication CreateApplication(IApplicationHeader oHeader)
        {
            return new FxApplication(oHeader);
        }

        /// <summary>
        /// All thirteen arguments pass in the same order to FxApplicationHeader, so the caller's
        /// argument order must match that constructor exactly.
        /// </summary>
        public IApplicationHeader CreateHeader(string strName, string strCategory, string strModel, string strDex, string strAuthor, string strCode, string strTool, eMeasureSystem MeasureSystem, string strDevice, string strFwVersion, string strFileVersion, string strLastModification, string sysLib)
        {
            return new FxApplicationHeader(strName, strCategory, strModel, strDex, strAuthor, strCode, strTool, MeasureSystem, strDevice, strFwVersion, strFileVersion, strLastModification, sysLib);
        }

        public IDeviceApplication CreateDeviceApplication(string strKey, string strUserName, string strDescription, IDevice oDevice)
        {
            return new DeviceApplication(strKey, strUserName, strDescription, oDevice);
        }

        public IApplicationTemplate CreateApplicationTemplate(IApplicationHeader oHeader)
        {
            return new FxApplicationTemplate(oHeader);
        }

        public IDisplays CreateDisplaysContainer()
        {
            return new DisplaysContainer();
        }

        public ISkinStudioTokens CreateTokens(INetworkProfile oNetProfile)
        {
            // The tokens are built around the network profile passed in.
            return new SkinStudioTokens(oNetProfile);
        }
    }
}
