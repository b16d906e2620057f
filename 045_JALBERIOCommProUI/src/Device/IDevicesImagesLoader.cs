/*
 * Declares device states and a contract that supplies device images by family ID or device name,
 * as one Image, an ImageList, or an index into a given ImageList.
 */
using System.Windows.Forms;
using System.Drawing;

namespace JALBERIO.CommPro.UI.Device
{
    public enum eDevicesStates
    {
        eAppLess=0,
        eError,
        eOffLine,
        eRunning,
        eNone,

        // States of a pass-through device; their names are part of its image names.
        DEFAULT = 5,
        /// <summary>
        /// Numbered 6 to 9 after DEFAULT, so all values run 0 to 9 without gaps.
        /// </summary>
        CAB_PASS_THRU_MODE,
        CAB_PASS_THRU_STATE,
        ENGINEER_PASS_THRU_MODE,
        ENGINEER_PASS_THRU_STATE,
    }
    public interface IDevicesImagesLoader
    {
        void CreateImageListOfFalmilyId(ushort familyID, ImageList myImageList);

        int GetIndexOfImageState(ushort familyID, ImageList myImageList, eDevicesStates eState);

        Image GetDeviceImage(ushort familyId,eDevicesStates eState);
        Image GetDeviceImage(string devName, eDevicesStates eState);
        ImageList GetDeviceImages(ushort familyId, eDevicesStates eState);
    }
}
