/*
 * Adds the FX16 pass-through images to the base device image loader. Each key is "fx16_passthru_"
 * plus a state name; the two animated pass-through states also get a frame suffix from 0 to 4.
 * CreateImageListOfFalmilyId fills a caller's shared ImageList, and GetIndexOfImageStatePassthru
 * looks keys up in that list. The other two getters load images fresh through LoadImage and never
 * touch it, so all four methods must build keys the same way.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

using JALBERIO.CommPro.UI.Device;

namespace JALBERIO.FXCommProN2.UI.Graphics
{
	public class DevicesImagesLoaderN2 : DevicesImagesLoader, IDevicesImagesLoaderN2
	{
		#region Public Members

		public DevicesImagesLoaderN2()
			: base()
		{
		}


		/// <summary>
		/// Calls the base first so its images come before these. The FX16 set is added only when
		/// DeviceType, compared case-insensitively, reports FX16.
		/// </summary>
		public override void CreateImageListOfFalmilyId(ushort familyID, ImageList myImageList)
		{
			base.CreateImageListOfFalmilyId(familyID, myImageList);

			string imageName = string.Empty;

			// Load FX images for passthru state

			if (DeviceType(familyID).ToUpper().Equals("FX16"))
			{
				imageName = "fx16_passthru_" + eDevicesStates.DEFAULT.ToString();
			
				// The DEFAULT key acts as a marker for the whole set: if it is already present,
				// nothing is added, so a repeat call cannot add duplicate keys.
				if (!myImageList.Images.ContainsKey(imageName))
				{
					myImageList.Images.Add(imageName, this.LoadImage(imageName));

					// Frames 0 to 4 inclusive, giving five images per animated state.
					for (int i = 0; i <= 4; ++i)
					{
						imageName = "fx16_passthru_" + eDevicesStates.CAB_PASS_THRU_STATE.ToString()+ "_" + i.ToString();
						myImageList.Images.Add(imageName, this.LoadImage(imageName));
					}

					for (int i = 0; i <= 4; ++i)
					{
						imageName = "fx16_passthru_" + eDevicesStates.ENGINEER_PASS_THRU_STATE.ToString() + "_" + i.ToString();
						myImageList.Images.Add(imageName, this.LoadImage(imageName));
					}

					imageName = "fx16_passthru_" + eDevicesStates.CAB_PASS_THRU_MODE.ToString();
					myImageList.Images.Add(imageName, this.LoadImage(imageName));

					imageName = "fx16_passthru_" + eDevicesStates.ENGINEER_PASS_THRU_MODE.ToString();
					myImageList.Images.Add(imageName, this.LoadImage(imageName));
				}
			}
			
		}

		/// <summary>
		/// Uses frame 0 for animated states, for example CAB_PASS_THRU_STATE maps to
		/// "fx16_passthru_CAB_PASS_THRU_STATE_0". A missing key returns 0, which is also the index
		/// of the list's first image.
		/// </summary>
		public int GetIndexOfImageStatePassthru(ImageList myImageList, eDevicesStates eState)
		{
			string imageName = string.Empty;
			int result = 0;

			// FX16 class
			if ((eState == eDevicesStates.DEFAULT) ||
					(eState == eDevicesStates.CAB_PASS_THRU_MODE) || (eState == eDevicesStates.ENGINEER_PASS_THRU_MODE))
			{
				imageName = "fx16_passthru_" + eState.ToString();
			}
			else
			{
				imageName = "fx16_passthru_" + eState.ToString() + "_0";
			}

			if (myImageList.Images.ContainsKey(imageName))
				result = myImageList.Images.IndexOfKey(imageName);

			return result;
		}

		/// <summary>
		/// Animated states use frame 4, the last of the five, instead of frame 0.
		/// </summary>
		public System.Drawing.Image GetDeviceImagePassthru(eDevicesStates eState)
		{
			Image image;
			string imageName = string.Empty;

			// FX16 class
			if ((eState == eDevicesStates.DEFAULT) ||
					(eState == eDevicesStates.CAB_PASS_THRU_MODE) || (eState == eDevicesStates.ENGINEER_PASS_THRU_MODE))
			{
				imageName = "fx16_passthru_" + eState.ToString();
			}
			else
			{
				imageName = "fx16_passthru_" + eState.ToString() + "_4";
			}

			image = LoadImage(imageName);

			return image;
		}

		/// <summary>
		/// Each call returns a new list: one image for the three static states, otherwise five
		/// images whose indices 0 to 4 match their frame numbers.
		/// </summary>
		public ImageList GetDeviceImagesPassthru(eDevicesStates eState)
		{
			ImageList lstImages = new ImageList();
			string imageName = string.Empty;

			// FX16 class
			if ((eState == eDevicesStates.DEFAULT) ||
					(eState == eDevicesStates.CAB_PASS_THRU_MODE) || (eState == eDevicesStates.ENGINEER_PASS_THRU_MODE))
			{
				imageName = "fx16_passthru_" + eState.ToString();
				lstImages.Images.Add(LoadImage(imageName));
			}
			else
			{
				for (int i = 0; i <= 4; ++i)
				{
					imageName = "fx16_passthru_" + eState.ToString() + "_" + i.ToString();
					lstImages.Images.Add(LoadImage(imageName));
				}
			}

			return lstImages;
		}

		#endregion
	}
}
