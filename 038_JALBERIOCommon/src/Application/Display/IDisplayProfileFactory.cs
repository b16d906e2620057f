/*
 * Factory that creates the display control application for a given application and device
 * application.
 */
using JALBERIO.Utilities.Attributes;
using JALBERIO.Common.Items;

namespace JALBERIO.Common.Application.Display
{
    [Factory]
    public interface IDisplayProfileFactory
    {
        IDisplayControlApplication CreateDisplayControlApplication(IApplication oFxApp, IDeviceApplication oDevApp);
    }
}
