/*
 * Binds a list view row to one N2 device. The row follows the device's network and operation
 * events, keeps a status string, and turns the device type and state into a text colour and an
 * image or animation index. Both constructors subscribe to the device events and store a callback,
 * which is invoked only when the network status changes. The item stays subscribed until
 * UnregisterEvents is called. Images change only while the item belongs to a list view that is not
 * in List view, but the text colour is set either way.
 */
using System.Collections.Generic;
using JALBERIO.FXCommProN2.Client;
using JALBERIO.FXCommProN2.UI.Graphics;
using JALBERIO.CommPro.UI.Device;
using JALBERIO.FXCommProN2.Skin;
using System.Drawing;
using System.Windows.Forms;

namespace JALBERIO.FXCommProN2.UI
{
    public class DeviceListViewItem : ListViewExItem
    {
        /// <summary>
        /// Callback that tells the owner a device changed; this class raises it only with
        /// DeviceStatusChanged.
        /// </summary>
        public delegate void DeviceHasChangedStatusCallBack(IN2Device device, eUIOperationType operation);

        private IN2Device _n2device;

        /// <summary>
        /// Text returned by Status. It stays null until the first network event or handled
        /// operation event.
        /// </summary>
        private string _netStatus;

        private DeviceHasChangedStatusCallBack _DeviceHasChangedStatus;

        /// <summary>
        /// Shows the device name with the given first image index. The name is captured here,
        /// whereas the Name property reads it live from the device.
        /// </summary>
        public DeviceListViewItem(IN2Device N2device, int idxFirstImage, DeviceHasChangedStatusCallBack deviceChanged)
            : base(N2device.Name, idxFirstImage)
        {
            _n2device = N2device;
            _n2device.NetworkStatusChangedEvent += new NetworkStatusHandler(_n2device_NetworkStatusChangedEvent);
            _n2device.OperationStatusChangedEvent += new OperationStatusHandler(_n2device_OperationStatusChangedEvent);
            _DeviceHasChangedStatus = deviceChanged;
        }

        /// <summary>
        /// Builds the row from explicit sub-item texts instead of the device name.
        /// </summary>
        public DeviceListViewItem(IN2Device N2device, string[] subItems, DeviceHasChangedStatusCallBack deviceChanged)
            : base(subItems)
        {
            _n2device = N2device;
            _n2device.NetworkStatusChangedEvent += new NetworkStatusHandler(_n2device_NetworkStatusChangedEvent);
            _n2device.OperationStatusChangedEvent += new OperationStatusHandler(_n2device_OperationStatusChangedEvent);
            _DeviceHasChangedStatus = deviceChanged;
        }

        /// <summary>
        /// FirmwareDownload and DeviceTrailblize read the status as their own result enums and
        /// refresh the online images. DeviceConfigED2 updates only the text, and DeviceConfig and
        /// any other type are ignored. None of these cases calls the owner's callback.
        /// </summary>
        void _n2device_OperationStatusChangedEvent(object sender, OperationEventArgs oea)
        {
            switch (oea.OperationType)
            {
                case ProcedureType.FirmwareDownload:
                    _netStatus = ((Client.Firmware.eFirmwareDownloadingResult)((OperationStatusEventArgs)oea).OperationStatus).ToString();
                    setImagesOnLine();
                    break;

                case ProcedureType.DeviceConfig:
                    break;

                case ProcedureType.DeviceConfigED2:
                    _netStatus = ((OperationStatusEventArgs)oea).OperationStatus.ToString();
                    break;

                case ProcedureType.DeviceTrailblize:
                    _netStatus = ((eDownloadingResult)((OperationStatusEventArgs)oea).OperationStatus).ToString();
                    setImagesOnLine();
                    break;

                default:
                    break;
            }
        }

        /// <summary>
        /// Any status other than Offline is treated as online. The callback runs after the images
        /// are set, so the owner sees the updated item.
        /// </summary>
        private void _n2device_NetworkStatusChangedEvent(object sender)
        {
            _netStatus = _n2device.NetworkStatus.ToString();

            if (_n2device.NetworkStatus == NetworkStatus.Offline)
            {
                setImagesOffLine();
            }
            else
            {
                setImagesOnLine();
            }

            _DeviceHasChangedStatus(_n2device, eUIOperationType.DeviceStatusChanged);
        }

        /// <summary>
        /// Re-applies the images from the current status. Unlike the network handler, only Online
        /// counts as online here, so any other status gets the offline look.
        /// </summary>
        public void SetIndexes()
        {
            if (_n2device.NetworkStatus == NetworkStatus.Online)
                setImagesOnLine();
            else
                setImagesOffLine();
        }

        public IN2Device N2Device
        {
            get { return _n2device; }
        }

        public string Name
        {
            get { return _n2device.Name; }
        }

        public string Status
        {
            get { return _netStatus; }
        }

        /// <summary>
        /// Removing a newly created delegate detaches the one added in the constructor, because
        /// delegates compare equal by target and method.
        /// </summary>
        public void UnregisterEvents()
        {
            _n2device.NetworkStatusChangedEvent -= new NetworkStatusHandler(_n2device_NetworkStatusChangedEvent);
            _n2device.OperationStatusChangedEvent -= new OperationStatusHandler(_n2device_OperationStatusChangedEvent);
        }

        /// <summary>
        /// The offline state always uses Animation, never a still image. The interface checks run
        /// in order, so a device matching several takes the first branch.
        /// </summary>
        private void setImagesOffLine()
        {
            ForeColor = Color.Red;

            if (ListView != null && ListView.View != View.List)
            {
                IDevicesImagesLoaderN2 graphicsHelper = new DevicesImagesLoaderN2();

                if (_n2device is IFxMasterDevice)
                {
                    IFxMasterDevice masterDevice = _n2device as IFxMasterDevice;
                    if (masterDevice.IsPassThroughEnabled == true)
                    {
                        // A master with pass-through enabled uses the pass-through image set,
                        // which takes no family ID.
                        int idxImageOffLinePassthru = graphicsHelper.GetIndexOfImageStatePassthru(ImageList, eDevicesStates.eOffLine);
                        Animation(idxImageOffLinePassthru);
                    }
                    else
                    {
                        int idxAnimationOffLine = graphicsHelper.GetIndexOfImageState(masterDevice.NetworkDevice.FamilyID, ImageList, eDevicesStates.eOffLine);
                        Animation(idxAnimationOffLine);
                    }
                }
                else if (_n2device is IPassThroughDevice)
                {
                    // Pass-through devices use the family ID of their network device.
                    ushort familyID = _n2device.NetworkDevice.FamilyID;

                    int idxAnimationOffLine = graphicsHelper.GetIndexOfImageState(familyID, ImageList, eDevicesStates.eOffLine);
                    Animation(idxAnimationOffLine);
                }
                else if (_n2device is IFxDevice)
                {
                    IFxDevice fxDevice = _n2device as IFxDevice;
                    ushort familyIDFxDevice = fxDevice.NetworkDevice.FamilyID;
                    int idxAnimationOffLine = graphicsHelper.GetIndexOfImageState(familyIDFxDevice, ImageList, eDevicesStates.eOffLine);
                    Animation(idxAnimationOffLine);
                }
                else
                {
                    // Devices matching none of the interfaces fall back to family ID 0.
                    int idxAnimationOffLine = graphicsHelper.GetIndexOfImageState(0, ImageList, eDevicesStates.eOffLine);
                    Animation(idxAnimationOffLine);
                }
            }
        }

        /// <summary>
        /// Each FX branch chooses one of three states. WORKING with no error flag gives the running
        /// image, a set error flag gives the animated error image regardless of run mode, and any
        /// other run mode without an error gives the app-less image. Steady states use
        /// SetItemImageStopAnimation, and only errors animate.
        /// </summary>
        private void setImagesOnLine()
        {
            IDevicesImagesLoaderN2 graphicsHelper = new DevicesImagesLoaderN2();

            ForeColor = Color.Black;

            if (ListView != null && ListView.View != View.List)
            {
                if (_n2device is IFxMasterDevice)
                {
                    IFxMasterDevice masterDevice = _n2device as IFxMasterDevice;
                    // Pass-through masters use the pass-through image set, which takes no family
                    // ID.
                    if (masterDevice.IsPassThroughEnabled == true)
                    {
                        if (masterDevice.FxStatus == eRunMode.WORKING && masterDevice.FxErrorFlag == false)
                        {
                            int idxImageOnLinePassthru = graphicsHelper.GetIndexOfImageStatePassthru(ImageList, eDevicesStates.eRunning);
                            SetItemImageStopAnimation(idxImageOnLinePassthru);
                        }
                        else if (masterDevice.FxErrorFlag)
                        {
                            int idxAnimationOnLinePassthru = graphicsHelper.GetIndexOfImageStatePassthru(ImageList, eDevicesStates.eError);
                            Animation(idxAnimationOnLinePassthru);
                        }
                        else
                        {
                            int idxImageOnLineNotConfigPassthru = graphicsHelper.GetIndexOfImageStatePassthru(ImageList, eDevicesStates.eAppLess);
                            SetItemImageStopAnimation(idxImageOnLineNotConfigPassthru);
                        }
                    }
                    else
                    {
                        if (masterDevice.FxStatus == eRunMode.WORKING && masterDevice.FxErrorFlag == false)
                        {
                            int idxImageOnLine = graphicsHelper.GetIndexOfImageState(masterDevice.NetworkDevice.FamilyID, ImageList, eDevicesStates.eRunning);
                            SetItemImageStopAnimation(idxImageOnLine);
                        }
                        else if (masterDevice.FxErrorFlag)
                        {
                            int idxAnimationOnLine = graphicsHelper.GetIndexOfImageState(masterDevice.NetworkDevice.FamilyID, ImageList, eDevicesStates.eError);
                            Animation(idxAnimationOnLine);
                        }
                        else
                        {
                            int idxImageOnLineNotConfig = graphicsHelper.GetIndexOfImageState(masterDevice.NetworkDevice.FamilyID, ImageList, eDevicesStates.eAppLess);
                            SetItemImageStopAnimation(idxImageOnLineNotConfig);
                        }
                    }
                }
                else if (_n2device is IFxDevice)
                {
                    IFxDevice fxDevice = _n2device as IFxDevice;

                    if (fxDevice.FxStatus == eRunMode.WORKING && fxDevice.FxErrorFlag == false)
                    {
                        int idxImageOnLine = graphicsHelper.GetIndexOfImageState(fxDevice.NetworkDevice.FamilyID, ImageList, eDevicesStates.eRunning);
                        SetItemImageStopAnimation(idxImageOnLine);
                    }
                    else if (fxDevice.FxErrorFlag)
                    {
                        int idxAnimationOnLine = graphicsHelper.GetIndexOfImageState(fxDevice.NetworkDevice.FamilyID, ImageList, eDevicesStates.eError);
                        Animation(idxAnimationOnLine);
                    }
                    else
                    {
                        int idxOnLineNotConfigured = graphicsHelper.GetIndexOfImageState(fxDevice.NetworkDevice.FamilyID, ImageList, eDevicesStates.eAppLess);
                        SetItemImageStopAnimation(idxOnLineNotConfigured);
                    }
                }
                else
                {
                    // A device matching neither FX interface gets the still app-less image with
                    // family ID 0; there is no separate pass-through branch in the online case.
                    int idxAnimationOnLine = graphicsHelper.GetIndexOfImageState(0, ImageList, eDevicesStates.eAppLess);
                    SetItemImageStopAnimation(idxAnimationOnLine);
                }
            }
        }
    }
}
