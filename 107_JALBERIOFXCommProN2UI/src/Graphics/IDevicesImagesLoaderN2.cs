/*
 * Extends the base image loader with three device-state lookups: an index within a supplied
 * ImageList, one Image, and an ImageList.
 */
using System.Drawing;
using System.Windows.Forms;

using JALBERIO.CommPro.UI.Device;

namespace JALBERIO.FXCommProN2.UI.Graphics {
  public interface IDevicesImagesLoaderN2 : IDevicesImagesLoader {
    int GetIndexOfImageStatePassthru(ImageList myImageList, eDevicesStates eState);
    Image GetDeviceImagePassthru(eDevicesStates eState);
    ImageList GetDeviceImagesPassthru(eDevicesStates eState);
  }
}
