using System.Windows.Forms;
using JALBERIO.CommPro.UI.Device;
using Xunit;

namespace UI.Tests
{
    public class DeviceImagesTests
    {
        [Fact]
        public void LoaderPicksTheImagesOfTheControllerFamily()
        {
            DevicesImagesLoader loader = new DevicesImagesLoader();
            ImageList list = new ImageList();

            // 0x0A01 is an FX VMA: its 13 state pictures are loaded at the first request.
            int error = loader.GetIndexOfImageState(0x0A01, list, eDevicesStates.eError);
            Assert.Equal(13, list.Images.Count);
            Assert.Equal("fxvma_eError_0", list.Images.Keys[error]);
            Assert.Equal("fxvma_eRunning", list.Images.Keys[loader.GetIndexOfImageState(0x0A01, list, eDevicesStates.eRunning)]);

            // A family the device list does not name shows as a third-party device.
            int other = loader.GetIndexOfImageState(0x1234, list, eDevicesStates.eOffLine);
            Assert.Equal("_3rd_eOffLine_0", list.Images.Keys[other]);
            Assert.Equal(26, list.Images.Count);

            Assert.Equal(64, loader.GetDeviceImage(0x0501, eDevicesStates.eAppLess).Width);
            Assert.Equal(5, loader.GetDeviceImages(0x0210, eDevicesStates.eError).Images.Count);
        }
    }
}
