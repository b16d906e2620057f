/*
 * Extends the device image loader with images for third-party slave devices. These images can be
 * added to a caller's image list, looked up by index in it, or loaded singly or as a sequence.
 * Keys have the form _3rdslave_<state> for the offline, none and running states. Every other state
 * uses five animation frames keyed _3rdslave_<state>_<n>, with n from 0 to 4.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using JALBERIO.CommPro.UI.Device;
using JALBERIO.Utilities.DesignByContract;

namespace JALBERIO.FXCommProBacNet.UI.Graphics
{
	public class DevicesImagesLoaderBACnet : DevicesImagesLoader, IDevicesImagesLoaderBACnet
	{
		public DevicesImagesLoaderBACnet()
		{
		}

		#region IDevicesImagesLoaderBACnet Members
		public override void CreateImageListOfFalmilyId(ushort familyID, ImageList myImageList)
		{
			base.CreateImageListOfFalmilyId (familyID, myImageList);
			string key = string.Empty;
			
			// Slave images are added only for the family whose string form is FFFF, and only after
			// the base class has loaded that family's own images.
			if(FamilyIDToString(familyID).ToUpper().Equals("FFFF"))
			{
				key = string.Format("_3rdslave_{0}",eDevicesStates.eOffLine);
				// The offline key acts as a marker: if it is already in the list, the whole slave
				// set counts as loaded and nothing is added again.
				if (!myImageList.Images.ContainsKey(key))
				{
					myImageList.Images.Add(key, LoadImage(key));
					
					for(int i=0; i<5; i++)
					{
						key = string.Format("_3rdslave_{0}_{1}", eDevicesStates.eError, i);
						myImageList.Images.Add(key, LoadImage(key));
					}

					for(int i=0; i<5; i++)
					{
						key = string.Format("_3rdslave_{0}_{1}", eDevicesStates.eError, i);
						myImageList.Images.Add(key, LoadImage(key));
					}

					key = string.Format("_3rdslave_{0}", eDevicesStates.eRunning);
					myImageList.Images.Add(key, LoadImage(key));

					key = string.Format("_3rdslave_{0}", eDevicesStates.eNone);
					myImageList.Images.Add(key, LoadImage(key));
				}
			}
		}

		public int GetIndexOfImageStateThirdPartySlave(ImageList myImageList, eDevicesStates eState)
		{
			string key = string.Empty;
			int index = 0;

			switch (eState)
			{
				case eDevicesStates.eOffLine :
				case eDevicesStates.eNone :
				case eDevicesStates.eRunning :
					key = string.Format("_3rdslave_{0}", eState);
					break;
				default:
					// An animated state is indexed by its first frame, so eError looks up
					// _3rdslave_eError_0. A key that is not in the list gives index 0.
					key = string.Format("_3rdslave_{0}_0", eState);
					break;
			} 

			if(myImageList.Images.ContainsKey(key))
			{
				index = myImageList.Images.IndexOfKey(key);
			}
			return index;
		}

        public Image GetDeviceImageThirdPartySlave (eDevicesStates eState)
        {
            Image oImage;
            string key = string.Empty;
            switch (eState)
            {
                case eDevicesStates.eOffLine:
                case eDevicesStates.eNone:
                case eDevicesStates.eRunning:
                    key = string.Format("_3rdslave_{0}", eState);
                    break;
                default:
                    // A single image of an animated state uses its last frame, _4, not the first.
                    key = string.Format("_3rdslave_{0}_4", eState);
                    break;
            } 
           
			oImage= LoadImage(key);
            return oImage;
        }

		public ImageList GetDeviceImagesThirdPartySlave(eDevicesStates eState)
		{
			ImageList oImgLst = new ImageList();
			string key = string.Empty;
			switch (eState)
			{
				case eDevicesStates.eOffLine :
				case eDevicesStates.eNone :
				case eDevicesStates.eRunning :
					key = string.Format("_3rdslave_{0}", eState);
					oImgLst.Images.Add(LoadImage(key));
					break;
				default:
					// The returned list is always new: it holds the five frames in order 0 to 4
					// for animated states, or one image for static states.
					for(int i=0; i<5; i++)
					{
						key = string.Format("_3rdslave_{0}_{1}", eState, i); 
						oImgLst.Images.Add(LoadImage(key));
					}
					break;
			} 
            return oImgLst;
		}
		#endregion
	}
}
