using System.Windows.Forms;
using System.Drawing;

using JALBERIO.CommPro.UI.Device;

namespace JALBERIO.FXCommProBacNet.UI.Graphics
{
    /// <summary>
    /// Interface for bacnet plugins. User can load images from resources or device info
    /// </summary>
    public interface IDevicesImagesLoaderBACnet:IDevicesImagesLoader
    {
        /// <summary>
        /// Returns the position, in the given image list, of the image used for a third-party slave
        /// device in the given state.
        /// </summary>
        int GetIndexOfImageStateThirdPartySlave(ImageList myImageList, eDevicesStates eState);

        /// <summary>
        /// Returns a single image for a third-party slave device in the given state.
        /// </summary>
        Image GetDeviceImageThirdPartySlave(eDevicesStates eState);
        /// <summary>
        /// Makes an list of device images to be used in UI
        /// </summary>
        /// <param name="eState">Device State</param>
        ImageList GetDeviceImagesThirdPartySlave(eDevicesStates eState);
    }
}
