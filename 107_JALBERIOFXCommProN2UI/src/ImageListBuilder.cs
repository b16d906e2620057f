/*
 * Builds WinForms ImageLists from embedded resources the first time they are asked for and caches
 * them in fields. After that, every call returns the same instance. Each public getter checks its
 * field for null and calls a private loader. The order of Add calls in each loader fixes the image
 * indices that callers depend on. The N2-point and custom-point builders make a fresh list each
 * time and size it to _deviceImagesSize squared.
 */
#region Imported types

using System;
using System.Windows.Forms;
using System.Drawing;

#endregion

namespace JALBERIO.FXCommProN2.UI
{
	#region (Class) ImageListBuilder

	/// <summary>
	/// Serie or row of imageList help build
	/// </summary>
	public class ImageListBuilder
	{
		/// <summary>
		/// Image of profile manager windows
		/// </summary>
		private ImageList _profileGroupByTypeImageList;

		/// <summary>
		/// Cache for the region grouping list. Its indices 0 and 1 match the type list.
		/// </summary>
		private ImageList _profileGroupByRegionImageList;

		/// <summary>
		/// Cache for the custom points list: device at 0, custom points at 1.
		/// </summary>
		private ImageList _profileCustomPointsImageList;

		/// <summary>
		/// One single-image cache per watch point type, each filled separately on first request.
		/// </summary>
		private ImageList _ilwatchInputPoint, _ilwatchOutputPoint, _ilwatchAttributePoint;

		/// <summary>
		/// Edge length in pixels of the square ImageSize set by the N2-point and custom-point
		/// builders. The constructor sets it to 64.
		/// </summary>
		private int _deviceImagesSize;

		public ImageListBuilder()
		{
			_deviceImagesSize = 64;
		}

		#region Operations

		/// <summary>
		/// This function help to build image for ProfileMakerPM and return object. If object have build , return that
		/// </summary>
		/// <returns></returns>
		public ImageList GetTotalProfileGroupByTypeImageList()
		{
			// Only the first call builds the list. Later calls return the same object, so any
			// change a caller makes to it is seen by every other caller.
			if (_profileGroupByTypeImageList == null)
				_LoadProfileGroupByTypeImageList();

			return _profileGroupByTypeImageList;
		}

		public ImageList GetTotalProfileRegionByTypeImageList()
		{
			if (_profileGroupByRegionImageList == null)
				_LoadProfileGroupByRegionImageList();

			return _profileGroupByRegionImageList;
		}

		public ImageList GetTotalProfileCustomPointsImageList()
		{
			if (_profileCustomPointsImageList == null)
				_LoadProfileCustomPointsImageList();

			return _profileCustomPointsImageList;
		}

		/// <summary>
		/// The switch has no default case, so an eType other than Input, Output or Attribute
		/// returns null.
		/// </summary>
		public ImageList GetWatchPointImageList(eType type)
		{
			ImageList result = null;

			switch(type)
			{
				case eType.Input:
				{
					if (_ilwatchInputPoint == null)
						_LoadWatchPointImageList(type);

					result = _ilwatchInputPoint;
					break;		 
				}
				case eType.Output:
				{
					if (_ilwatchOutputPoint == null)
						_LoadWatchPointImageList(type);

					result = _ilwatchOutputPoint;
					break;
				}
				case eType.Attribute:
				{
					if (_ilwatchAttributePoint == null)
						_LoadWatchPointImageList(type);

					result = _ilwatchAttributePoint;
					break;
				}
			}

			return result;
		}

		#endregion

		#region Private Helper

		#region Creat profile images

		/// <summary>
		/// Load images of pofile maker PM
		/// </summary>
		private void _LoadProfileGroupByTypeImageList()
		{
			// The order of these Adds fixes the indices 0 to 4. Inserting an image earlier shifts
			// every index after it.
			_profileGroupByTypeImageList = new ImageList();

			//	0 
			_profileGroupByTypeImageList.Images.Add(Properties.Resources.Device);
			//	1
			_profileGroupByTypeImageList.Images.Add(Properties.Resources.Field);
			//	2
			_profileGroupByTypeImageList.Images.Add(Properties.Resources.Input);
			//	3
			_profileGroupByTypeImageList.Images.Add(Properties.Resources.Output);
			//	4
			_profileGroupByTypeImageList.Images.Add(Properties.Resources.Attribute);
		}

		private void _LoadProfileGroupByRegionImageList()
		{
			// Device and Field keep indices 0 and 1 as in the type list. Regions 1 to 7 follow at
			// indices 2 to 8, so region_3 sits at index 4.
			_profileGroupByRegionImageList = new ImageList();

			//	0 
			_profileGroupByRegionImageList.Images.Add(Properties.Resources.Device);
			//	1
			_profileGroupByRegionImageList.Images.Add(Properties.Resources.Field);
			//	2
			_profileGroupByRegionImageList.Images.Add(Properties.Resources.region_1);
			//	3
			_profileGroupByRegionImageList.Images.Add(Properties.Resources.region_2);
			//	4
			_profileGroupByRegionImageList.Images.Add(Properties.Resources.region_3);
			//	5
			_profileGroupByRegionImageList.Images.Add(Properties.Resources.region_4);
			//	6
			_profileGroupByRegionImageList.Images.Add(Properties.Resources.region_5);
			//	7
			_profileGroupByRegionImageList.Images.Add(Properties.Resources.region_6);
			//	8
			_profileGroupByRegionImageList.Images.Add(Properties.Resources.region_7);
		}

		private void _LoadProfileCustomPointsImageList()
		{
			_profileCustomPointsImageList = new ImageList();

			//0 : Device
			_profileCustomPointsImageList.Images.Add(Properties.Resources.Device);
			//1 : CUSTOM POINTS
			_profileCustomPointsImageList.Images.Add(Properties.Resources.calendar);
		}

        /// <summary>
        /// Builds only the list for the requested type. The default throw is reached only by a type
        /// outside the three handled here.
        /// </summary>
        private void _LoadWatchPointImageList(eType type)
        {
            switch (type)
            {
                case eType.Input:
                    {
                        _ilwatchInputPoint = new ImageList();
                        _ilwatchInputPoint.Images.Add(Properties.Resources.Input);
                        break;
                    }
                case eType.Output:
                    {
                        _ilwatchOutputPoint = new ImageList();
                        _ilwatchOutputPoint.Images.Add(Properties.Resources.Output);
                        break;
                    }
                case eType.Attribute:
                    {
                        _ilwatchAttributePoint = new ImageList();
                        _ilwatchAttributePoint.Images.Add(Properties.Resources.Attribute);
                        break;
                    }

                default:
                    throw new ApplicationException("Image for type not found");
            }
        }

		#endregion

		#region Create N2 Properties Images

		/// <summary>
		/// Load n2 properties image for device display
		/// </summary>
		/// <param name="point">eN2Point image</param>
		/// <returns></returns>
		private ImageList _LoadN2PointImages(eN2PointsImages point)
		{
			// Starts as an empty list and stays so for unmatched enum values, so the method never
			// returns null.
			ImageList result = new ImageList();

			switch(point)
			{
				case eN2PointsImages.Input:		result = _Load_N2Point_Input();
					break;

				case eN2PointsImages.Output:	result = _Load_N2Point_Output();
					break;

				case eN2PointsImages.Attribute:	result = _Load_N2Point_Attribute();
					break;
			}

			// Set after the switch so the size applies whichever branch ran: 64 by 64 with the
			// constructor's value.
			result.ImageSize = new Size(_deviceImagesSize, _deviceImagesSize);

			return result;
		}

		private ImageList _Load_N2Point_Input()
		{
			ImageList result = new ImageList();

			return result;
		}

		private ImageList _Load_N2Point_Output()
		{
			ImageList result = new ImageList();

			return result;
		}

		private ImageList _Load_N2Point_Attribute()
		{
			ImageList result = new ImageList();

			return result;
		}

		#endregion

		#region Create Custom Points Images

		/// <summary>
		/// Load custom points image for device display
		/// </summary>
		/// <param name="point">eCustomPoint image</param>
		/// <returns></returns>
		private ImageList _LoadCustomPointImages(eCustomPointsImages point)
		{
			// Same empty-list fallback as the N2 builder, for any value other than Struct and
			// Scheduler.
			ImageList result = new ImageList();

			switch(point)
			{
				case eCustomPointsImages.Struct:		result = _Load_CustomPoint_Struct();
					break;
				case eCustomPointsImages.Scheduler:		result = _Load_CustomPoint_Scheduler();
					break;
			}

			result.ImageSize = new Size(_deviceImagesSize, _deviceImagesSize);

			return result;
		}

		private ImageList _Load_CustomPoint_Struct()
		{
			ImageList result = new ImageList();

			return result;
		}

		private ImageList _Load_CustomPoint_Scheduler()
		{
			ImageList result = new ImageList();

			return result;
		}

		#endregion

		#endregion
	}

	#endregion
}
