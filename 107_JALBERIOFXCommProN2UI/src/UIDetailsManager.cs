using System;
using System.Collections.Generic;
using System.Drawing;
using System.Resources;
using System.Windows.Forms;

// Internal Modules
using JALBERIO.Common.Items;
using JALBERIO.Common.Network.N2;
using JALBERIO.Common.Types;
using JALBERIO.Common.UoM;
using JALBERIO.CommPro.UI.Layout;
using JALBERIO.FXCommProN2.Client;
using JALBERIO.UI;
using JALBERIO.UI.Controls;

namespace JALBERIO.FXCommProN2.UI
{
	/// <summary>
	/// This class manages the creation and updating of the devices and points details list view 
	/// </summary>
	internal class UIDetailsManager
	{
		#region enum

		/// <summary>
		/// Lists the possible type for the list view data types: device details, point details and none.
		/// </summary>
		private enum eLvDetailsType
		{
			DeviceDetails,
			PointDetails,
			None
		};

		/// <summary>
		/// Lists the device common details field to display
		/// </summary>
		private enum eLvDeviceCommonDetailsFields
		{
			KEY_DETVIEW_DEVICE_DEVICENAME,
			KEY_DETVIEW_DEVICE_N2ADDRESS,
			KEY_DETVIEW_DEVICE_NETSTATUS,

			// This must be the last one
			FieldsNumber
		};

		/// <summary>
		/// Lists the device details columns to display
		/// </summary>
		private enum eLvDeviceDetailsColumns
		{
			/// <summary>
			/// Displays the field names
			/// </summary>
			Field,

			/// <summary>
			/// Displays the field values
			/// </summary>
			Value,

			/// <summary>
			/// This must be the last one
			/// </summary>
			ColumnsNumber
		}

		/// <summary>
		/// Lists the type of file supported by a device
		/// </summary>
		private enum eLvDeviceDetailsFileTypeID
		{
			KEY_DETVIEW_DEVICE_FILEID_APPLICATION,
			KEY_DETVIEW_DEVICE_FILEID_SKINCOMMPRO,
			KEY_DETVIEW_DEVICE_FILEID_SKINXPRESS
		}

		/// <summary>
		/// Lists the device FX details field to display
		/// </summary>
		private enum eLvDeviceFXDetailsFields
		{
			KEY_DETVIEW_DEVICE_FXSTATUS,
			KEY_DETVIEW_DEVICE_FWVER,
			KEY_DETVIEW_DEVICE_APPID,
			KEY_DETVIEW_DEVICE_UOM,
			KEY_DETVIEW_DEVICE_PASSTROUGHMODE,
			KEY_DETVIEW_DEVICE_FILESYSTEM,
			KEY_DETVIEW_DEVICE_FAMID,            
			KEY_DETVIEW_DEVICE_CUSTID,
			KEY_DETVIEW_DEVICE_PROFID,

			// This must be the last one
			FieldsNumber
		}

		/// <summary>
		/// Lists the device PRN details field to display
		/// </summary>
		private enum eLvDevicePRNDetailsFields
		{
			KEY_DETVIEW_DEVICE_PRNHEADER_DEV_NAME,
			KEY_DETVIEW_DEVICE_PRNHEADER_DEV_GROUP,
			KEY_DETVIEW_DEVICE_PRNHEADER_APP_NAME,
			KEY_DETVIEW_DEVICE_PRNHEADER_APP_GROUP,
			KEY_DETVIEW_DEVICE_PRNHEADER_ENG_UNIT,
			KEY_DETVIEW_DEVICE_PASSTROUGHMODE,

			// This must be the last one
			FieldsNumber
		}

        /// <summary>
        /// Lists the device passthru details field to display
        /// </summary>
        private enum eLvDevicePassthruDetailsFields
        {
            KEY_DETVIEW_DEVICE_PASSTHRU_IS_ATTACHED,
            KEY_DETVIEW_DEVICE_PASSTHRU_IS_ATTACHABLE,

            // This must be the last one
            FieldsNumber
        }

		/// <summary>
		/// Lists the details columns to display
		/// </summary>
		private enum eLvPointDetailsColumns
		{
			/// <summary>
			/// Displays the field names
			/// </summary>
			Field,

			/// <summary>
			/// Displays the field values
			/// </summary>
			Value,

			/// <summary>
			/// This must be the last one
			/// </summary>
			ColumnsNumber
		}

		/// <summary>
		/// Lists the point details field to display
		/// </summary>
		private enum eLvPointDetailsFields
		{
			KEY_DETVIEW_POINT_DEVICENAME,
			KEY_DETVIEW_POINT_DEVADDRESS,
			KEY_DETVIEW_POINT_REGION,
			KEY_DETVIEW_POINT_OBJNUMBER,
			KEY_DETVIEW_POINT_SHORTNAME,
			KEY_DETVIEW_POINT_LONGNAME,
			KEY_DETVIEW_POINT_DIRECTION,
			KEY_DETVIEW_POINT_SNVTTYPE,
			KEY_DETVIEW_POINT_PERMANENCE,
			KEY_DETVIEW_POINT_OVERRIDESTATUS,
			KEY_DETVIEW_POINT_VALUE,

			// This must be the last one
			FieldsNumber
		}

		#endregion

		#region Const

		private const string KEY_VALUE_INVALID		= "Invalid";
		private const string KEY_VALUE_UNRELIABLE	= "KEY_VALUE_UNRELIABLE";

		private const string LV_DETAILS_KEY			= "LVK";
		private const string PRN_HEADER				= "PRN_HEADER";

		private const string KEY_DETVIEW_DEVICE_FILEID_SEPARATOR	= " + ";
		private const string KEY_YES = "KEY_YES";
		private const string KEY_NO = "KEY_NO";

		//Layout data
		private const eDimension _WidthPerc							= eDimension.Percentage_35;
		private const eDimension _HeightPerc						= eDimension.Percentage_25;

		// list view
		private const int LV_DEVICE_BORDER_HDISTANCE = 10;
		private const int LV_DEVICE_BORDER_VDISTANCE = 10;
		private const int LV_DEVICE_HSIZE			 = 140;
		private const int LV_DEVICE_VSIZE			 = 70;

		private const int LV_DETAIL_BORDER_HDISTANCE = 6;
		private const int LV_DETAIL_BORDER_VDISTANCE = 20;

		#endregion

		#region Member Variables
		// Communication manager
		private IN2Device		_dev;
		private ICommProN2Point _point;
		private string			_regionName;
		private Size			_actualSizeDetView;

		// data display
		private DoubleBufferListView _lvDetailsView;
		private eLvDetailsType _ListViewDataType	= eLvDetailsType.None;
		private ResourceManager	_rsM;
        private eMeasureSystem   _measureSystem;

		private bool _isDispDev = false;
		private bool _bTestTeamVersionEnabled = false;
		#endregion

		#region Constructor
		/// <summary>
		/// Create the object.
		/// </summary>
		/// <param name="actualScreenSize">Main form actual size</param>
		/// <param name="layMan">Main form layout manager</param>
		/// <param name="rsm">Resource manager</param>
		/// <param name="TestTeamVersionEnabled">Enable Customer ID and Profile ID access</param>
		/// <returns>Nothing.</returns>
		public UIDetailsManager(Size actualScreenSize, LayoutManager layMan, ResourceManager rsm, bool TestTeamVersionEnabled)
		{
			// Save the resource manager
			_rsM = rsm;

			// TestTeam Version enabled
			_bTestTeamVersionEnabled = TestTeamVersionEnabled;

			// Region name default
			_regionName = "";

			// Sizes initialized
			_actualSizeDetView = new Size(actualScreenSize.Width / 3, actualScreenSize.Height / 4);

			// Info about the point
			_lvDetailsView					= new DoubleBufferListView();
			_lvDetailsView.HeaderStyle		= ColumnHeaderStyle.None;
			_lvDetailsView.View				= View.Details;
			_lvDetailsView.FullRowSelect	= true;

			// Fill all area
			_lvDetailsView.Dock = DockStyle.Fill;

			// Initialize the columns title text
			string [] columns ={ Utils.GetTextFromKey(_rsM, "KEY_DETVIEW_COLUMNHEAD_DETAILS"), 
									 Utils.GetTextFromKey(_rsM, "KEY_DETVIEW_COLUMNHEAD_VALUES")};
			
			// Each of the two columns takes half the panel width less 12 pixels, e.g. a
			// 1200-pixel-wide screen gives a 400-pixel panel and 188-pixel columns.
			int colSize = _actualSizeDetView.Width/2 - 12;

			// The device column enum is used to create the columns for both device and point mode.
			// Both enums have the same two columns.
			for (int i=0; i < (int)eLvDeviceDetailsColumns.ColumnsNumber; ++i)
			{
				_lvDetailsView.Columns.Add(LV_DETAILS_KEY + ((eLvDeviceDetailsColumns)i).ToString(), columns[i], colSize);
			}

			layMan.AddWindow(eWindowIDs.KEY_WIN_DETAILS_VIEW.ToString(),
							(int) eWindowGroupIDs.LAY_DEFAULT_DETAILS_ID, _lvDetailsView, (int)eWindowPriorities.WIN_SET_TO_VIEW,
							eWindowOrientation.Vertical, _WidthPerc, _HeightPerc);
		}
		#endregion

		#region Private Function
		/// <summary>
		/// This function refresh and display all details for the given device
		/// </summary>
		private void _RefreshDeviceDetails()
		{
			
			// Device events can arrive from a non-UI thread. The call is marshalled to the list
			// view's thread, and this instance returns so the work is not done twice.
			if (_lvDetailsView.InvokeRequired)
			{
				// call the function defined in its own thread
				RefreshDeviceDetailsCallback d = new RefreshDeviceDetailsCallback(_RefreshDeviceDetails);
				_lvDetailsView.Invoke(d);
				return;			
			}	
			
			_isDispDev = true;

			// BeginUpdate is paired with EndUpdate at the end of the method. An exception between
			// them leaves the list view in update mode.
			_lvDetailsView.BeginUpdate();
	
			// Common rows always occupy the first three items, so every device-specific row is
			// addressed as an offset from this count (3).
			int index = (int) eLvDeviceCommonDetailsFields.FieldsNumber;

			// Fill device details
			FillCommonDetails();			

			// Check which type of device
			if(_dev is I3rdPartyDevice)
			{
				// Fill detail column of Simple N2 Device
				I3rdPartyDevice device = (I3rdPartyDevice)_dev;
				// Only on explore
				if(device.IsExplored)
				{
					// For a third-party device the PRN block follows the three common rows
					// directly, so its rows start at index 3.
					CreatePRNDetails();
				
					IPRNCommProN2Profile itemHeader = device.N2Profile;

					// These offsets follow eLvDevicePRNDetailsFields order. Reordering that enum
					// requires changing these lines too.
					_lvDetailsView.Items[ index ].SubItems[1].Text =	itemHeader.Header.DeviceName;
					_lvDetailsView.Items[ 1 +index ].SubItems[1].Text = itemHeader.Header.DeviceGroup;
					_lvDetailsView.Items[ 2 +index ].SubItems[1].Text =	itemHeader.Header.ApplicationName;
					_lvDetailsView.Items[ 3 +index ].SubItems[1].Text =	itemHeader.Header.ApplicationGroup;
					_lvDetailsView.Items[ 4 +index ].SubItems[1].Text =	itemHeader.Header.EngineeringUnits;

                    //If it is a gateway device, display it
                    if (device is I3rdPartyGatewayDevice)
                        _lvDetailsView.Items[ 5 +index ].SubItems[1].Text = "N2 Gateway";
                    else
                        _lvDetailsView.Items[ 5 + index ].SubItems[1].Text = "";
				}
			}
			else if(_dev is IFxDevice)
			{
				IFxDevice device = (IFxDevice)_dev;

				if (device.NetworkStatus == NetworkStatus.Online)
				{
					string file			= "";
					CreateFXDetails();

                    // Rows 7 and 8 of the FX block exist only when the test-team flag is on.
                    // Writing them otherwise would index past the end of the list.
                    if (_bTestTeamVersionEnabled)
                    {
                        // Retrieve the device customer ID
                        _lvDetailsView.Items[7 + index].SubItems[1].Text = (device).CustomerID;

                        // Retrieve the device profile ID
                        _lvDetailsView.Items[8 + index].SubItems[1].Text = device.ProfileID;
                    }
					// The FamilyID row sits at offset 6 in both modes because only the rows after
					// it are skipped.
					_lvDetailsView.Items[ 6 + index].SubItems[1].Text = device.FamilyID;

                    
					// Device "FW ver" value

					string strFWVersion = "v";
					
					strFWVersion = device.CompleteFwVersion;
					
					_lvDetailsView.Items[ 1 +index ].SubItems[1].Text = strFWVersion;
					_lvDetailsView.Items[ 2 +index ].SubItems[1].Text = device.ApplicationID;
					_lvDetailsView.Items[ 3 +index ].SubItems[1].Text = ((IN2Device)device).MeasurementSystem;

					if (!device.FxErrorFlag)
					{
						// Device FX status value
						if (device.FxStatus == eRunMode.IDLE)
						{
							string str = Utils.GetTextFromKey(_rsM, "KEY_DETVIEW_APPLICATIONLESS");
							// An offline run mode means there is no application, so the
							// application ID row is overwritten with a placeholder.
							_lvDetailsView.Items[0+index].SubItems[1].Text = str;			
							_lvDetailsView.Items[2+index].SubItems[1].Text = "---";			
						}
						else
						{
							string strFxStatus = Utils.GetTextFromKey(_rsM, device.FxStatus.ToString());
							_lvDetailsView.Items[0+index].SubItems[1].Text = strFxStatus;			
						}
					}
					else
					{
						KeyValuePair<byte, eDeviceErrors> kvp = device.FxErrorCode;
						// The text combines the error name with the raw code as two hex digits,
						// e.g. a code of 10 shows as "… - 0x0A".
						string errorCode = kvp.Value.ToString() + " - 0x" + device.FxErrorCode.Key.ToString("X2");
						_lvDetailsView.Items[ 0 +index ].SubItems[1].Text = errorCode;
					}

					// Device Pass through Mode value
					if(_dev is IFxMasterDevice && ((IFxMasterDevice)device).IsPassThroughEnabled)
					{
						_lvDetailsView.Items[4 +index ].SubItems[1].Text = "Enabled";
					}
					else if (_dev is IFxSlaveDevice)
					{
						_lvDetailsView.Items[4 +index ].SubItems[1].Text = "FX Slave";
					}
					else if (_dev is IFxGatewayDevice)
					{
						_lvDetailsView.Items[4 + index].SubItems[1].Text = "FX Gateway";
					}
					else
					{
						_lvDetailsView.Items[4 +index ].SubItems[1].Text = "Disabled";
					}

                    file = "";

                    // Display the list of supported file types
                    if (device.FileSystem != null)
                    {
                        string sFileID = "";
                        foreach (KeyValuePair<eJalberioFileTypeID, string> kvp in device.FileSystem.SupportedFileType)
                        {
                            switch (kvp.Key)
                            {
                                case eJalberioFileTypeID.Application:
                                    sFileID = eLvDeviceDetailsFileTypeID.KEY_DETVIEW_DEVICE_FILEID_APPLICATION.ToString();
                                    break;

                                case eJalberioFileTypeID.CommProSkin:
                                    sFileID = eLvDeviceDetailsFileTypeID.KEY_DETVIEW_DEVICE_FILEID_SKINCOMMPRO.ToString();
                                    break;

                                case eJalberioFileTypeID.BuilderExpressSkin:
                                    sFileID = eLvDeviceDetailsFileTypeID.KEY_DETVIEW_DEVICE_FILEID_SKINXPRESS.ToString();
                                    break;

                                default:
                                    sFileID = kvp.Key.ToString();
                                    break;
                            }

                            // The separator goes only between entries, e.g. two supported types
                            // give "A + B" with no trailing separator.
                            if (file != "")
                            {
                                file += (KEY_DETVIEW_DEVICE_FILEID_SEPARATOR); // add separator box
                            }
                            file += Utils.GetTextFromKey(_rsM, sFileID); // add file type
                        }
                    }

                    // An empty text here means there is no file system or no supported types;
                    // either way a placeholder is shown.
                    if (file == "")
                    {
                        file = "---";
                    }
                    _lvDetailsView.Items[5 + index].SubItems[1].Text = file;

					// Update PRN details if device is explored
					if (device.IsExplored && device.N2Profile is IPRNCommProN2Profile)
					{
                        if (_bTestTeamVersionEnabled)
                        {
                            // With the test-team flag on, all 9 FX rows exist, so the PRN rows
                            // start at 3 + 9 = 12.
                            index += (int)eLvDeviceFXDetailsFields.FieldsNumber;
                        }
                        else
                        {
                            // When the test-team flag is off, CreateFXDetails skips the customer
                            // and profile ID rows, so the FX block has 7 rows instead of 9: (9 -
                            // 3) + 1 = 7. The PRN rows therefore start at 3 + 7 = 10, not 12.
                            index += ((((int)eLvDeviceFXDetailsFields.FieldsNumber) - 3) + 1);
                        }

						// Displays the tags
						CreatePRNDetails();

						IPRNCommProN2Profile itemHeader = (IPRNCommProN2Profile)device.N2Profile;

						_lvDetailsView.Items[ index ].SubItems[1].Text = itemHeader.Header.DeviceName;
						_lvDetailsView.Items[ 1 +index ].SubItems[1].Text = itemHeader.Header.DeviceGroup;
						_lvDetailsView.Items[ 2 +index ].SubItems[1].Text =	itemHeader.Header.ApplicationName;
						_lvDetailsView.Items[ 3 +index ].SubItems[1].Text =	itemHeader.Header.ApplicationGroup;
						_lvDetailsView.Items[ 4 +index ].SubItems[1].Text =	itemHeader.Header.EngineeringUnits;
					}
				}
				else // add PRN details : device offline but explored
				{	
					if (device.IsExplored && device.N2Profile is IPRNCommProN2Profile)
					{
						// Displays the tags
						CreatePRNDetails();

						IPRNCommProN2Profile itemHeader = (IPRNCommProN2Profile)device.N2Profile;

						_lvDetailsView.Items[ index ].SubItems[1].Text = itemHeader.Header.DeviceName;
						_lvDetailsView.Items[ 1 +index ].SubItems[1].Text = itemHeader.Header.DeviceGroup;
						_lvDetailsView.Items[ 2 +index ].SubItems[1].Text =	itemHeader.Header.ApplicationName;
						_lvDetailsView.Items[ 3 +index ].SubItems[1].Text =	itemHeader.Header.ApplicationGroup;
						_lvDetailsView.Items[ 4 +index ].SubItems[1].Text =	itemHeader.Header.EngineeringUnits;
					}
				}
			}

            if (_dev is IPassThroughDevice)
            {
                // Pass-through rows are appended after whatever blocks were created above. Their
                // start is taken from the current item count rather than from a fixed offset.
                index = _lvDetailsView.Items.Count;
                IPassThroughDevice device = (IPassThroughDevice)_dev;

                // Displays the tags
                CreatePassthruDetails();

                string isAttached = _dev.IsAttached ? Utils.GetTextFromKey(_rsM, KEY_YES) : Utils.GetTextFromKey(_rsM, KEY_NO);
                string isAttachable = device.IsAttachable ? Utils.GetTextFromKey(_rsM, KEY_YES) : Utils.GetTextFromKey(_rsM, KEY_NO);

                _lvDetailsView.Items[index].SubItems[1].Text = isAttached;
                _lvDetailsView.Items[1 + index].SubItems[1].Text = isAttachable;
            }

			
			_lvDetailsView.EndUpdate();
			

		}

		private void FillCommonDetails()
		{
			//Displays the tags
			CreateCommonDetails();

			//Fill the tags with the value
			_lvDetailsView.Items[(int)eLvDeviceCommonDetailsFields.KEY_DETVIEW_DEVICE_DEVICENAME].SubItems[1].Text = _dev.Name;
			_lvDetailsView.Items[(int)eLvDeviceCommonDetailsFields.KEY_DETVIEW_DEVICE_N2ADDRESS].SubItems[1].Text = _dev.N2Address;
			_lvDetailsView.Items[(int)eLvDeviceCommonDetailsFields.KEY_DETVIEW_DEVICE_NETSTATUS].SubItems[1].Text = _dev.NetworkStatus.ToString();
		}

		/// <summary>
		/// This function create the list view for displaying common device details
		/// </summary>
		private void CreateCommonDetails()
		{
			// This rebuilds the list from scratch and marks it as device mode, so the next point
			// refresh recreates its own rows.
			_ListViewDataType = eLvDetailsType.DeviceDetails;
			_lvDetailsView.Items.Clear();

			for (int index = 0 ; index < (int)eLvDeviceCommonDetailsFields.FieldsNumber ; ++index)
			{
				ListViewItem item = new ListViewItem();
				item.Tag          = (eLvDeviceCommonDetailsFields)index;
				item.Text         = Utils.GetTextFromKey(_rsM, ((eLvDeviceCommonDetailsFields)index).ToString());
				item.SubItems.Add("");
				_lvDetailsView.Items.Add(item);
			}
		}

		/// <summary>
		/// This function create the list view for displaying FX device details
		/// </summary>
		private void CreateFXDetails()
		{
			for (int index = 0 ; index < (int)eLvDeviceFXDetailsFields.FieldsNumber ; ++index)
			{
                // Customer ID and profile ID are the last two FX fields. Skipping them keeps the
                // other rows at their enum positions, so the fixed offsets used by
                // _RefreshDeviceDetails stay valid.
                if (!_bTestTeamVersionEnabled && (index == (int)eLvDeviceFXDetailsFields.KEY_DETVIEW_DEVICE_CUSTID))
                {
                    continue;
                }
				if (_bTestTeamVersionEnabled || (index != (int)eLvDeviceFXDetailsFields.KEY_DETVIEW_DEVICE_PROFID))
				{
					ListViewItem item = new ListViewItem();
					item.Tag          = (eLvDeviceFXDetailsFields)index;
					item.Text         = Utils.GetTextFromKey(_rsM, ((eLvDeviceFXDetailsFields)index).ToString());
					item.SubItems.Add("");
					_lvDetailsView.Items.Add(item);
				}
			}
		}

		/// <summary>
		/// This function create the list view for displaying PRN device details
		/// </summary>
		private void CreatePRNDetails()
		{

			for (int index = 0 ; index < (int)eLvDevicePRNDetailsFields.FieldsNumber ; ++index)
			{
				ListViewItem item = new ListViewItem();
				item.Tag          = (eLvDevicePRNDetailsFields)index;
				item.Text         = Utils.GetTextFromKey(_rsM, ((eLvDevicePRNDetailsFields)index).ToString());
				item.SubItems.Add("");
				_lvDetailsView.Items.Add(item);
			}
		}

        /// <summary>
        /// This function create the list view for displaying IP Passthru details
        /// </summary>
        private void CreatePassthruDetails()
        {

            for (int index = 0; index < (int)eLvDevicePassthruDetailsFields.FieldsNumber; ++index)
            {
                ListViewItem item = new ListViewItem();
                item.Tag = (eLvDevicePassthruDetailsFields)index;
                item.Text = Utils.GetTextFromKey(_rsM, ((eLvDevicePassthruDetailsFields)index).ToString());
                item.SubItems.Add("");
                _lvDetailsView.Items.Add(item);
            }
        }        
		#endregion

		#region Public Functions

		/// <summary>
		/// This function push all device details to the UIDetailsManager
		/// </summary>
		/// <param name="Device">device</param>
		/// <returns>Nothing.</returns>
		public void UpdateDetails(IN2Device Device)
		{
			// Check null object
			if(Device != null)
			{
				// Handlers are removed before _dev is replaced, so the old device or point no
				// longer drives refreshes of this view.
				UnRegisterAllEvent();

				_dev = Device;

				// Register for the device network status changes
				_dev.NetworkStatusChangedEvent += new NetworkStatusHandler(dev_NetworkStatusChangedEvent);
				_dev.OperationStatusChangedEvent += new OperationStatusHandler(dev_OperationStatusChangedEvent);
				
				_RefreshDeviceDetails();
			}
		}

		/// <summary>
		/// This function push all point details to the UIDetailsManager
		/// </summary>
		/// <param name="Point">point</param>
		/// <returns>Nothing.</returns>
		public void UpdateDetails(ICommProN2Point Point)
		{
			// Check null object
			if(Point != null)
			{
				_point  = Point;
                // The region label must be computed from the new point before the refresh uses it.
                _setRegionName();
				
				// This runs after _point has been replaced, so only the new point's handlers are
				// removed here. The previous point's handlers stay attached, and its events are
				// ignored only because the sender no longer equals _point.
				UnRegisterAllEvent();

				if(Point != null)
				{
					// NVOs have no RT implementation
					if (!(Point is ICommProCustomPoint))
					{
						// Register for the device network status changes
						_point.NetworkStatusChangedEvent += new NetworkStatusHandler(dev_NetworkStatusChangedEvent);
						// Register for point value changes
						_point.OperationStatusChangedEvent += new OperationStatusHandler(dev_OperationStatusChangedEvent);
					}

					_RefreshPointDetails();					
				}
				else
				{
					// Clear the screen
					ClearDetails();
				} 
			} // if Point != null
		}

		/// <summary>
		/// Clear all point details on the user interface
		/// </summary>
		/// <returns>Nothing.</returns>
		public void ClearDetails()
		{
			_lvDetailsView.SuspendLayout();
			ClearListViewItem();
			UnRegisterAllEvent();

			_dev   = null;
			_point = null;
			_lvDetailsView.PerformLayout();			
		}

		/// <summary>
		/// Clear all details and remove all items from the user interface
		/// </summary>
		/// <returns>Nothing.</returns>
		public void ClearAllDetails()
		{
			_lvDetailsView.SuspendLayout();
			ClearListViewItem();
			UnRegisterAllEvent();

			_dev   = null;
			_point = null;
			// Unlike ClearDetails, this removes the rows too and resets the mode flag, so a
			// later point refresh recreates its rows.
			_ListViewDataType = eLvDetailsType.None;
			_lvDetailsView.Items.Clear();
			_lvDetailsView.PerformLayout();	
		}
		/// <summary>
		/// This function sets the measurement system used to display point values
		/// </summary>
		/// <param name="MeasurementSystem">measurement system</param>
		/// <returns>Nothing.</returns>
        public void SetMeasurementSystem(eMeasureSystem MeasurementSystem)
        {
            _measureSystem = MeasurementSystem;
            // Changing the system re-renders only when a point is shown. Device details do not
            // depend on it.
            if (_point != null)
            {
                _RefreshPointDetails();
            }
        }
        public void Refresh(eUIOperationType type)
        {
            // Any type other than DeviceDetails refreshes the point view.
            if (type == eUIOperationType.DeviceDetails)
            {
                if (_dev != null)
                {
                    _RefreshDeviceDetails();
                }
            }
            else
            {
                if (_point != null)
                {
                    _RefreshPointDetails();
                }
            }
        }

		public bool isDisplayingDeviceDetails
		{
			get 
			{
				return _isDispDev;
			}
		}
		#endregion

		#region Private Function
		/// <summary>
		/// Removal uses new delegate instances. This works because delegate equality compares the
		/// target and the method, not the instance.
		/// </summary>
		private void UnRegisterAllEvent()
		{
			if (_dev != null)
			{
				// Unregister from the device network status changes
				_dev.NetworkStatusChangedEvent -= new NetworkStatusHandler(dev_NetworkStatusChangedEvent);
				_dev.OperationStatusChangedEvent -= new OperationStatusHandler(dev_OperationStatusChangedEvent);
			}

			if (_point != null)
			{
				// Unregister from the point network status changes
				_point.NetworkStatusChangedEvent -= new NetworkStatusHandler(dev_NetworkStatusChangedEvent);
				_point.OperationStatusChangedEvent -= new OperationStatusHandler(dev_OperationStatusChangedEvent);
			}
		}

		/// <summary>
		/// This function invalidates all point values in the details view when the device is offline
		/// </summary>
		/// <returns>Nothing.</returns>
		private void _InvalidatePointValue() 
		{
			if (_lvDetailsView.InvokeRequired) 
			{
				InvalidatePointValueCallback d = new InvalidatePointValueCallback(_InvalidatePointValue);
				_lvDetailsView.Invoke(d);
			} 
			else 
			{
				// Row KEY_DETVIEW_POINT_VALUE exists only in point mode. Calling this while the
				// device rows are shown writes to whatever row has that index.
				_lvDetailsView.Items[(int)eLvPointDetailsFields.KEY_DETVIEW_POINT_VALUE].ForeColor = Color.Brown;
				_lvDetailsView.Items[(int)eLvPointDetailsFields.KEY_DETVIEW_POINT_VALUE].SubItems[1].Text = Utils.GetTextFromKey(_rsM, "KEY_VALUE_OFFLINE");
			}
		}

		/// <summary>
		/// This function clears and refreshes all point details on the user interface
		/// </summary>
		/// <returns>Nothing.</returns>
		private void _RefreshPointDetails() 
		{
			if (_lvDetailsView.InvokeRequired) 
			{
				// call the function defined in its own thread
				RefreshPointDetailsCallback d = new RefreshPointDetailsCallback(_RefreshPointDetails);
				_lvDetailsView.Invoke(d);
				return;
			} 
			
			_lvDetailsView.BeginUpdate();
			_isDispDev = false;
			
			// clear view and prepare display mode
			ClearListViewItem();
			CreatePointDetailsListview();

			// if object is not null then reinit fields
			if (_point != null)
			{
				// Update Details window
				if(_point != null)
				{
					// Common details
					_lvDetailsView.Items[(int)eLvPointDetailsFields.KEY_DETVIEW_POINT_DEVICENAME].SubItems[1].Text = _point.DeviceName;
					_lvDetailsView.Items[(int)eLvPointDetailsFields.KEY_DETVIEW_POINT_DEVADDRESS].SubItems[1].Text = _point.DeviceAddress;
                    if (!(_point is ICommProCustomPoint))
                    {
                        _lvDetailsView.Items[(int)eLvPointDetailsFields.KEY_DETVIEW_POINT_REGION].SubItems[1].Text = _regionName + " (" + _point.RegionIndex + ")";
                        _lvDetailsView.Items[(int)eLvPointDetailsFields.KEY_DETVIEW_POINT_OBJNUMBER].SubItems[1].Text = _point.ObjectNumber.ToString();
                    }
                    else
                    {
                        _lvDetailsView.Items[(int)eLvPointDetailsFields.KEY_DETVIEW_POINT_REGION].SubItems[1].Text = string.Empty;
                        _lvDetailsView.Items[(int)eLvPointDetailsFields.KEY_DETVIEW_POINT_OBJNUMBER].SubItems[1].Text = string.Empty;
                    }
					_lvDetailsView.Items[(int)eLvPointDetailsFields.KEY_DETVIEW_POINT_SHORTNAME].SubItems[1].Text = _point.ShortName;
					_lvDetailsView.Items[(int)eLvPointDetailsFields.KEY_DETVIEW_POINT_LONGNAME].SubItems[1].Text = _point.LongName;
					_lvDetailsView.Items[(int)eLvPointDetailsFields.KEY_DETVIEW_POINT_DIRECTION].SubItems[1].Text = _point.Direction.ToString();
					_lvDetailsView.Items[(int)eLvPointDetailsFields.KEY_DETVIEW_POINT_PERMANENCE].SubItems[1].Text = _point.Permanence.ToString();
					_lvDetailsView.Items[(int)eLvPointDetailsFields.KEY_DETVIEW_POINT_OVERRIDESTATUS].SubItems[1].Text = _point.IsOverridden.ToString();

					// Value's details
					string sUoMLabel = "";
					
				
					if (!_point.IsValueValid)
					{
						// Point is "Offline": only this information is shown
                        _lvDetailsView.Items[(int)eLvPointDetailsFields.KEY_DETVIEW_POINT_VALUE].ForeColor = Color.Black;
                        _lvDetailsView.Items[(int)eLvPointDetailsFields.KEY_DETVIEW_POINT_VALUE].SubItems[1].Text = Utils.GetTextFromKey(_rsM, "KEY_VALUE_OFFLINE");
					}
                    else if (!(_point is ICommProCustomPoint))
                    {
					    string sValue = "";
					    // The value is treated as unreliable when the point says so or when its
					    // text equals "Invalid". Overridden points are coloured blue, others
					    // brown.
					    if(!_point.IsReliable || _point.Value.ToString() == KEY_VALUE_INVALID)
					    {
                            // Any failure while resetting the item to invalid is ignored, so the
                            // unreliable text is still shown.
                            try
                            {
                                (_point.Item as IItem).ResetToInvalid();
                            }
                            catch
                            {
                            }
						    sValue = Utils.GetTextFromKey(_rsM, KEY_VALUE_UNRELIABLE);
						    if (_point!= null && _point.IsOverridden)
						    {
							    _lvDetailsView.Items[(int)eLvPointDetailsFields.KEY_DETVIEW_POINT_VALUE].ForeColor = Color.Blue;
						    }
						    else
						    {
							    _lvDetailsView.Items[(int)eLvPointDetailsFields.KEY_DETVIEW_POINT_VALUE].ForeColor = Color.Brown;
						    }
					    }
					    else if (_point!= null)
					    {
						    if(_point.IsOverridden)
						    {
							    _lvDetailsView.Items[(int)eLvPointDetailsFields.KEY_DETVIEW_POINT_VALUE].ForeColor = Color.Blue;
						    }
						    else
						    {
							    _lvDetailsView.Items[(int)eLvPointDetailsFields.KEY_DETVIEW_POINT_VALUE].ForeColor = Color.Black;
						    }
						    if (_point.Value is INumericValue)
						    {
							    // Update the measure system displaying
							    (_point.Value as INumericValue).System = _measureSystem;
 
							    // Apply UoM
							    sUoMLabel = (_point.Value as INumericValue).Unit.Label;

							    // Update the data item with the new value
							    sValue = _point.Value.ToString();
						    }
                            else
                            {						
							    sValue = _point.Value.ToString();
						    }
					    }
					    else
					    {
						    _lvDetailsView.Items[(int)eLvPointDetailsFields.KEY_DETVIEW_POINT_VALUE].ForeColor = Color.Black;
						    sValue = _point.Value.ToString();
						    sUoMLabel = (_point as IPRNPoint).UoMLabel;
					    }

					    // Do we need to show the unit?
					    if(sUoMLabel == "#")
						    sUoMLabel = "";

					    // A "#" label is blanked just above, so unitless values show as the bare
					    // value followed by a space.
					    _lvDetailsView.Items[(int)eLvPointDetailsFields.KEY_DETVIEW_POINT_VALUE].SubItems[1].Text = sValue+ " " + sUoMLabel;
				    }

					// Displaying the type
				    string sType = _point.Type.NumericID.ToString();
				    string sTypeName = _point.Type.Name;

				    if(_point.Type.Name.Contains("NVT"))
				    {
					    // Names containing "NVT" lose their first five characters in the displayed
					    // type name.
					    sTypeName = _point.Type.Name.Substring(5, _point.Type.Name.Length-5);
				    }

                    string sData = sType + " - " + sTypeName;
				    
				    if ((_point.Value) is INumericValue)
				    {
					    // Apply UoM
					    sUoMLabel = (_point.Value as INumericValue).Unit.Label;
				    }
                    else if ((_point.Value) is IEnumValue)
                    {
                        sUoMLabel = "Enum";
                    }
                    else if ((_point.Value) is IStructValue)
                    {
                        sUoMLabel = "Struct";
                    }
                    else if ((_point.Value) is IArrayValue)
                    {
                        sUoMLabel = "Array";
                    }

					// The bracket holds the unit label for numeric values or the value kind for
					// enum, struct and array values. Otherwise it holds whatever label is left
					// from the value section, which may be empty.
					sData += " [" + sUoMLabel + "]";

				    _lvDetailsView.Items[(int)eLvPointDetailsFields.KEY_DETVIEW_POINT_SNVTTYPE].SubItems[1].Text = sData;
				} // Point != null
			}
			else // No data
			{
				// clear all fields
				_lvDetailsView.Items[(int)eLvPointDetailsFields.KEY_DETVIEW_POINT_DEVICENAME].SubItems[1].Text = _point.DeviceName;
				_lvDetailsView.Items[(int)eLvPointDetailsFields.KEY_DETVIEW_POINT_DEVADDRESS].SubItems[1].Text = _point.DeviceAddress;

				_lvDetailsView.Items[(int)eLvPointDetailsFields.KEY_DETVIEW_POINT_SHORTNAME].SubItems[1].Text = "";
				_lvDetailsView.Items[(int)eLvPointDetailsFields.KEY_DETVIEW_POINT_LONGNAME].SubItems[1].Text = "";
				_lvDetailsView.Items[(int)eLvPointDetailsFields.KEY_DETVIEW_POINT_REGION].SubItems[1].Text = "";
				_lvDetailsView.Items[(int)eLvPointDetailsFields.KEY_DETVIEW_POINT_DIRECTION].SubItems[1].Text = "";
				_lvDetailsView.Items[(int)eLvPointDetailsFields.KEY_DETVIEW_POINT_OBJNUMBER].SubItems[1].Text = "";
				_lvDetailsView.Items[(int)eLvPointDetailsFields.KEY_DETVIEW_POINT_PERMANENCE].SubItems[1].Text = "";
				_lvDetailsView.Items[(int)eLvPointDetailsFields.KEY_DETVIEW_POINT_VALUE].SubItems[1].Text = "";
				_lvDetailsView.Items[(int)eLvPointDetailsFields.KEY_DETVIEW_POINT_OVERRIDESTATUS].SubItems[1].Text = "";
			}
			
			_lvDetailsView.EndUpdate();			
		}
		
		/// <summary>
		/// This function update the user interface according to the display mode of the current view
		/// </summary>
		/// <returns>Nothing.</returns>
		private void CreatePointDetailsListview()
		{ 
			// Point rows are rebuilt only when switching from another mode. Otherwise the existing
			// rows are kept and just their values are rewritten.
			if (_ListViewDataType != eLvDetailsType.PointDetails)
			{
				// clear current view
				_lvDetailsView.Items.Clear();

				_ListViewDataType = eLvDetailsType.PointDetails;

				// create the list items
				for (int index = 0 ; index < (int)eLvPointDetailsFields.FieldsNumber ; ++index)
				{
					ListViewItem item = new ListViewItem();
					item.Tag          = (eLvPointDetailsFields)index;
					item.Text         = Utils.GetTextFromKey(_rsM, ((eLvPointDetailsFields)index).ToString());
					item.SubItems.Add("");
					_lvDetailsView.Items.Add(item);
				}
			}
		}
        private void _setRegionName()
        {
            // Unknown region indexes give an empty name, so the region shows as " (n)".
            switch (Convert.ToInt32(_point.RegionIndex))
            {
                case ((int)eRegionID.REGION_AI):
                    _regionName = "AI";
                    break;
                case ((int)eRegionID.REGION_BI):
                    _regionName = "BI";
                    break;
                case ((int)eRegionID.REGION_AO):
                    _regionName = "AO";
                    break;
                case ((int)eRegionID.REGION_BO):
                    _regionName = "BO";
                    break;
                case ((int)eRegionID.REGION_ADF):
                    _regionName = "ADF";
                    break;
                case ((int)eRegionID.REGION_ADI):
                    _regionName = "ADI";
                    break;
                case ((int)eRegionID.REGION_BD):
                    _regionName = "BD";
                    break;
                default:
                    _regionName = "";
                    break;
            }
        }
		#endregion
				
		#region Event Publishing
		/// <summary>
		/// React if a change occurs in the operation status of the device or point
		/// </summary>
		/// <param name="sender">device or point</param>
		/// <param name="oea">operation event arguments</param>
		/// <returns>Nothing.</returns>
		private void dev_OperationStatusChangedEvent(Object sender, OperationEventArgs oea)
		{
			// check if sender is point
			if (sender is ICommProN2Point)
			{
				// update if current point is touched
				if ((ICommProN2Point)sender == _point)
				{
					HandleDetailsValueRefresh(sender);
				}
			}
			else if (sender == (object)_dev)
			{
				// update the details of the device on all operation status change
				HandleDetailsValueRefresh(sender);				
			}
		}

		/// <summary>
		/// React when the network status of the device or point changes
		/// </summary>
		/// <param name="sender">device or point</param>
		/// <returns>Nothing.</returns>
		private void dev_NetworkStatusChangedEvent(object sender) 
		{
			// check if sender is point
			if (sender is ICommProN2Point)
			{
				// update if current point is touched
				if ((ICommProN2Point)sender == _point)
				{
					// and invalidate value
					_InvalidatePointValue();					
				}
			}
			else if (sender == (object)_dev)
			{
				// update the details of the device on all network status change
				HandleDetailsValueRefresh(sender);				
			}
		}
		#endregion
		#region Delegate Publishing
		/// <summary>
		/// Invalidates all point values in the details view when the device is offline
		/// </summary>
		private delegate void InvalidatePointValueCallback();

		/// <summary>
		/// Clears and refreshes all details of the point
		/// </summary>
		private delegate void RefreshPointDetailsCallback();

		/// <summary>
		/// Refreshes all details of the device
		/// </summary>
		private delegate void RefreshDeviceDetailsCallback();

		/// <summary>
		/// Clears all details of the listview
		/// </summary>
		private delegate void ClearListViewItemCallback();
		#endregion

		#region Helper Functions

        private void ClearListViewItem()
        {
            if (_lvDetailsView.InvokeRequired)
            {
                // call the function defined in its own thread
                ClearListViewItemCallback d = new ClearListViewItemCallback(ClearListViewItem);
                // The delegate is invoked on the list view's thread, and this call returns once it
                // has run there.
                _lvDetailsView.Invoke(d);
                return;
            }

            // Clear device details
            foreach (ListViewItem item in _lvDetailsView.Items)
            {
                // Only the value column is blanked. The field rows and their labels stay, so the
                // view keeps its current mode.
                item.SubItems[1].Text = "";
            }
        }

		private void HandleDetailsValueRefresh(object sender)
		{
			// Device senders get a full device refresh. Every other sender is treated as the
			// current point.
			if (sender is IN2Device)
			{
				_RefreshDeviceDetails();	
			}
			else
			{
				_RefreshPointDetails();	
			}
		}
		#endregion
		
	}
}
