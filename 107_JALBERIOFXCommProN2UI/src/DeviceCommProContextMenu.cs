/*
 * Builds the right-click menu for one or more selected N2 devices, choosing which items appear and
 * which are enabled from each device's supported operations, type, network status, run mode, file
 * system and watch-template state. The constructor stores the selection and flags, then calls
 * CreateDeviceContextMenu once, so the menu reflects device state only at construction time. That
 * method collects items into per-group lists and hands them to base-class helpers in a fixed
 * order, using CheckDevicesConsistency, IsOperationSupportedByWholeDevices and
 * IsFileTypeSupportedByWholeDevices to decide what a multi-device selection may offer. Each item's
 * Name is an enum member's string, which the two click handlers parse back and forward as an
 * eUIOperationType through _PerformSelectedOperation.
 */
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using JALBERIO.UI;
using JALBERIO.FXCommProN2.Client;
using CommProUI = JALBERIO.CommPro.UI;
using System;


namespace JALBERIO.FXCommProN2.UI
{
    /// <summary>Specializes CommProContextMenu to manage the device context menu</summary>
    internal class DeviceCommProContextMenu : CommProContextMenu
    {
        /// <summary>
        /// Group keys; each name, via ToString, is the resource key for a group caption built in
        /// CreateDeviceContextMenu.
        /// </summary>
        private enum eDeviceCtxMenuGroup
        {
            KEY_CM_GRP_DEV_APPLICATION,
            KEY_CM_GRP_DEV_TREND,
            KEY_CM_GRP_DEV_PARAMETERS,
            KEY_CM_GRP_DEV_PASSTHROUGH,
            KEY_CM_GRP_DEV_FIRMWARE,
            KEY_CM_GRP_WATCH_TEMPLATE
        };

        /// <summary>
        /// Operations handled purely in the UI layer: each name is both the menu item's Name and
        /// its resource key, and ActionUIDeviceOperationHandler parses the Name back into this
        /// enum, so renaming a member changes both lookup and dispatch.
        /// </summary>
        private enum eDeviceCtxMenuUiOPerations
        {
            KEY_CM_DEV_EXPLORE_PROFILE,
            KEY_CM_DEV_START_APP,
            KEY_CM_DEV_STOP_APP,
            KEY_CM_DEV_REMOVE_DEVICE,
            KEY_CM_DEV_SHOW_DETAILS,
            KEY_CM_DEV_RENAME,
            KEY_CM_DEV_DEFINE_TEMPLATE,
            KEY_CM_DEV_APPLY_TEMPLATE,
            KEY_CM_DEV_SKIN
        };
        #region Variables

        /// <summary>
        /// Selection the menu is built for; it must hold at least one device, because index 0 is
        /// read unconditionally and drives most per-item decisions.
        /// </summary>
        List<IN2Device> _DeviceList;
        /// <summary>
        /// When true, a Remove item is appended at the very end, unless the first device is a
        /// pass-through device.
        /// </summary>
        private bool _bHandleMultiDevice;
        /// <summary>
        /// Lets IOM devices receive the application download item and the explore profile item.
        /// </summary>
        private bool _enableIomAppDownload;
        /// <summary>
        /// Starts true and is cleared by the constructor only when more than one device is
        /// selected; several items exist only for a single selection.
        /// </summary>
        private bool _bOneDeviceSelected = true;
        /// <summary>
        /// The firmware download item is offered only for ConnectionType.DirectConnection.
        /// </summary>
        private ConnectionType _connType;
        /// <summary>
        /// May be null; the apply-template item is then left disabled.
        /// </summary>
        private IUIWatchTemplateManager _uiWatchTemplateMngr;

        #endregion

        /// <summary> Device context menu constructor</summary>
        /// <param name="ResManager">Resource manager to handle ressource in the context menu</param>
        /// <param name="SelectedOperation">Call back function to call when the user has clicked on an item</param>
        /// <param name="Devices">List of devices</param>
        /// <param name="HandleMultiDevice">Value "True" to add multi device owned items in the menu</param>
        public DeviceCommProContextMenu(System.Resources.ResourceManager ResManager, SelectedOperationCallBack SelectedOperation,
            List<IN2Device> Devices, bool enableIomAppDownload, bool HandleMultiDevice, ConnectionType connType, IUIWatchTemplateManager uiWatchTemplateMngr
            ):base(ResManager, SelectedOperation)
        {
            // The caller's list is kept by reference, not copied.
            _DeviceList = Devices;
            _enableIomAppDownload = enableIomAppDownload;
            _uiWatchTemplateMngr = uiWatchTemplateMngr;

            _bHandleMultiDevice = HandleMultiDevice;

            // A count of 0 or 1 leaves _bOneDeviceSelected true.
            if (_DeviceList.Count > 1)
                _bOneDeviceSelected = false;

            // All fields must be set before this point, because CreateDeviceContextMenu reads
            // every one of them.
            _connType = connType;
            CreateDeviceContextMenu();
        }

        /// <summary> Create the context menu and add items according to the number and operations of devices </summary>
        private void CreateDeviceContextMenu()
        {
            // Items are gathered per group first, so the operation loop can run in any order while
            // groups are still added to the menu in a fixed order afterwards.
            List<ToolStripMenuItem> tsMaintenance = new List<ToolStripMenuItem>();
            List<ToolStripItem> tsApplication = new List<ToolStripItem>();
            List<ToolStripMenuItem> tsCommParameters = new List<ToolStripMenuItem>();
            List<ToolStripMenuItem> tsTrend = new List<ToolStripMenuItem>();
            List<ToolStripMenuItem> tsPassthru = new List<ToolStripMenuItem>();
            List<ToolStripItem> tsFirmware = new List<ToolStripItem>();

            // Filled by AddWatchTemplateItems only when the watch template group is shown.
            List<ToolStripItem> tsWatchTemplate = new List<ToolStripItem>();
            ToolStripMenuItem tsMnu = null;

            // Set inside the operation loop and read later, because the graphic commissioning item
            // is placed outside the groups.
            bool bHandlePassThruTrend = false;

            // Computed once and reused by the firmware and upload cases.
            bool bAreAllSelectedDevicesMatched = CheckDevicesConsistency();

            //--- APPLICATION COMMAND ---
            //Add download application to the context menu according to the global behaviour of all devices
            foreach (IN2Device dev in _DeviceList)
            {
                // Scans all devices: the first one that supports either download operation and
                // passes the IOM check yields a single item, and the break stops duplicates.
                if (dev.SupportedOperations.Contains(eKeyDeviceOperation.KEY_STD_DOWNLOAD_APPLICATION)
                    || dev.SupportedOperations.Contains(eKeyDeviceOperation.KEY_FTP_DOWNLOAD_APPLICATION))
                {
                    // IOM devices qualify only when _enableIomAppDownload is true.
                    if (!Utils.IsIOMDevice((dev as IFxDevice).FamilyID) || _enableIomAppDownload)
                    {
                        tsMnu = new ToolStripMenuItem();
                        // The item is always named after the FTP key; ActionDeviceOperationHandler
                        // maps both download keys to DownloadStdApplication anyway.
                        tsMnu.Name = eKeyDeviceOperation.KEY_FTP_DOWNLOAD_APPLICATION.ToString();
                        tsMnu.Text = Utils.GetTextFromKey(_rsM, eKeyDeviceOperation.KEY_FTP_DOWNLOAD_APPLICATION.ToString());
                        tsMnu.Image = JALBERIO.FXCommProN2.UI.Properties.Resources.Download;

                        // Enablement follows the first selected device's network status, not the
                        // device that matched above.
                        if (_DeviceList[0].NetworkStatus == NetworkStatus.Online)
                            tsMnu.Click += new EventHandler(ActionDeviceOperationHandler);

                        else
                            tsMnu.Enabled = false;

                        tsApplication.Add(tsMnu);
                        break;
                    }
                }
            }


            // Iterates only the first device's operations and keeps those every other device also
            // supports, so the menu offers the intersection of all selected devices' operations.
            foreach (eKeyDeviceOperation DeviceOperation in _DeviceList[0].SupportedOperations)
            {
                // Download was handled by the loop above, so it is skipped here to avoid a second
                // item.
                if (DeviceOperation == eKeyDeviceOperation.KEY_STD_DOWNLOAD_APPLICATION
                    || DeviceOperation == eKeyDeviceOperation.KEY_FTP_DOWNLOAD_APPLICATION)
                    continue;


                if (!IsOperationSupportedByWholeDevices(DeviceOperation))
                    continue;

                // Inside this switch, continue moves on to the next operation of the foreach;
                // operations with no case produce nothing.
                switch (DeviceOperation)
                {

                    case eKeyDeviceOperation.KEY_DOWNLOAD_FW:
                        // Firmware download requires all devices to share family and operation
                        // count, and a direct connection.
                        if (!bAreAllSelectedDevicesMatched)
                            continue;

                        if (_connType != ConnectionType.DirectConnection)
                            continue;

                        tsMnu = new ToolStripMenuItem();
                        tsMnu.Name = eKeyDeviceOperation.KEY_DOWNLOAD_FW.ToString();
                        tsMnu.Text = Utils.GetTextFromKey(_rsM, eKeyDeviceOperation.KEY_DOWNLOAD_FW.ToString());
                        tsMnu.Image = JALBERIO.FXCommProN2.UI.Properties.Resources.Download;

                        if (_DeviceList[0].NetworkStatus == NetworkStatus.Online)
                            tsMnu.Click += new EventHandler(ActionDeviceOperationHandler);

                        tsFirmware.Add(tsMnu);

                        continue;

                    case eKeyDeviceOperation.KEY_UPLOAD_APPLICATION:
                        // Upload is offered only for a single, consistent Fx device whose file
                        // system lists at least one type, Application among them.
                        if (!_bOneDeviceSelected
                            || !bAreAllSelectedDevicesMatched
                            || (_DeviceList[0] as IFxDevice).FileSystem == null
                            || (_DeviceList[0] as IFxDevice).FileSystem.SupportedFileType.Count == 0
                            || !IsFileTypeSupportedByWholeDevices(eJalberioFileTypeID.Application))
                            continue;

                        tsMnu = new ToolStripMenuItem();
                        tsMnu.Name = eKeyDeviceOperation.KEY_UPLOAD_APPLICATION.ToString();
                        tsMnu.Text = Utils.GetTextFromKey(_rsM, eKeyDeviceOperation.KEY_UPLOAD_APPLICATION.ToString());
                        tsMnu.Image = JALBERIO.FXCommProN2.UI.Properties.Resources.Upload;

                        if (_DeviceList[0].NetworkStatus == NetworkStatus.Online)
                            tsMnu.Click += new EventHandler(ActionDeviceOperationHandler);

                        else
                            tsMnu.Enabled = false;

                        tsApplication.Add(tsMnu);

                        continue;

                    case eKeyDeviceOperation.KEY_FORCE_APPLICATION_STATUS:

                        // Reset is needed because tsMnu still holds the previous case's item; the
                        // null test below relies on it to detect a run mode that has no Start or
                        // Stop item.
                        tsMnu = null;
                        // Start or Stop is offered only for one online Fx device that is not a
                        // master with pass-through currently enabled.
                        if (_bOneDeviceSelected == true &&
                            _DeviceList[0].NetworkStatus == NetworkStatus.Online &&
                            _DeviceList[0] is IFxDevice &&
                            (!(_DeviceList[0] is IFxMasterDevice) || (_DeviceList[0] as IFxMasterDevice).IsPassThroughEnabled == false))
                        {
                            // With the error flag set, both Start and Stop are added after a
                            // separator, and the remaining run-mode logic is skipped.
                            if ((_DeviceList[0] as IFxDevice).FxErrorFlag == true)
                            {
                                ToolStripSeparator tmp = new ToolStripSeparator();
                                tsApplication.Add(tmp);

                                tsMnu = new ToolStripMenuItem();
                                tsMnu.Name = eDeviceCtxMenuUiOPerations.KEY_CM_DEV_START_APP.ToString();
                                tsMnu.Text = Utils.GetTextFromKey(_rsM, eDeviceCtxMenuUiOPerations.KEY_CM_DEV_START_APP.ToString());
                                tsMnu.Image = JALBERIO.FXCommProN2.UI.Properties.Resources.play.ToBitmap();
                                tsMnu.Click += new EventHandler(ActionUIDeviceOperationHandler);
                                tsApplication.Add(tsMnu);

                                tsMnu = new ToolStripMenuItem();
                                tsMnu.Name = eDeviceCtxMenuUiOPerations.KEY_CM_DEV_STOP_APP.ToString();
                                tsMnu.Text = Utils.GetTextFromKey(_rsM, eDeviceCtxMenuUiOPerations.KEY_CM_DEV_STOP_APP.ToString());
                                tsMnu.Image = JALBERIO.FXCommProN2.UI.Properties.Resources.stop.ToBitmap();
                                tsMnu.Click += new EventHandler(ActionUIDeviceOperationHandler);
                                tsApplication.Add(tsMnu);

                                continue;
                            }

                            // Without the error flag, IDLE yields Start and WORKING yields Stop;
                            // any other run mode leaves tsMnu null and adds nothing.
                            switch ((_DeviceList[0] as IFxDevice).FxStatus)
                            {
                                case eRunMode.IDLE:
                                    tsMnu = new ToolStripMenuItem();
                                    tsMnu.Name = eDeviceCtxMenuUiOPerations.KEY_CM_DEV_START_APP.ToString();
                                    tsMnu.Text = Utils.GetTextFromKey(_rsM, eDeviceCtxMenuUiOPerations.KEY_CM_DEV_START_APP.ToString());
                                    tsMnu.Image = JALBERIO.FXCommProN2.UI.Properties.Resources.play.ToBitmap();

                                    if (_DeviceList[0].NetworkStatus == NetworkStatus.Online)
                                        tsMnu.Click += new EventHandler(ActionUIDeviceOperationHandler);

                                    else
                                        tsMnu.Enabled = false;

                                    break;


                                case eRunMode.WORKING:
                                    tsMnu = new ToolStripMenuItem();
                                    tsMnu.Name = eDeviceCtxMenuUiOPerations.KEY_CM_DEV_STOP_APP.ToString();
                                    tsMnu.Text = Utils.GetTextFromKey(_rsM, eDeviceCtxMenuUiOPerations.KEY_CM_DEV_STOP_APP.ToString());
                                    tsMnu.Image = JALBERIO.FXCommProN2.UI.Properties.Resources.stop.ToBitmap();

                                    if (_DeviceList[0].NetworkStatus == NetworkStatus.Online)
                                        tsMnu.Click += new EventHandler(ActionUIDeviceOperationHandler);

                                    else
                                        tsMnu.Enabled = false;

                                    break;
                            }

                            // The separator is added only together with an item, so no lone
                            // separator is left behind.
                            if (tsMnu != null)
                            {
                                ToolStripSeparator tmp = new ToolStripSeparator();
                                tsApplication.Add(tmp);

                                tsApplication.Add(tsMnu);
                            }
                        }

                        continue;

                    case eKeyDeviceOperation.KEY_TREND_UPLOAD:

                        // The trend upload item is always clickable; network status is not checked
                        // here.
                        tsMnu = new ToolStripMenuItem();
                        tsMnu.Name = eKeyDeviceOperation.KEY_TREND_UPLOAD.ToString();
                        tsMnu.Text = Utils.GetTextFromKey(_rsM, eKeyDeviceOperation.KEY_TREND_UPLOAD.ToString());
                        tsMnu.Image = JALBERIO.FXCommProN2.UI.Properties.Resources.Upload;

                        tsMnu.Click += new EventHandler(ActionDeviceOperationHandler);

                        tsTrend.Add(tsMnu);

                        continue;

                    case eKeyDeviceOperation.KEY_TIME_SYNC:

                        tsMnu = new ToolStripMenuItem();
                        tsMnu.Name = eKeyDeviceOperation.KEY_TIME_SYNC.ToString();
                        tsMnu.Text = Utils.GetTextFromKey(_rsM, eKeyDeviceOperation.KEY_TIME_SYNC.ToString());
                        tsMnu.Image = JALBERIO.FXCommProN2.UI.Properties.Resources.history;

                        // Time sync is clickable only for an online device that is neither a slave
                        // nor a gateway; otherwise it is shown disabled.
                        if (_DeviceList[0].NetworkStatus == NetworkStatus.Online
                            && !(_DeviceList[0] is IFxSlaveDevice)
                            && !(_DeviceList[0] is IFxGatewayDevice))
                            tsMnu.Click += new EventHandler(ActionDeviceOperationHandler);

                        else
                            tsMnu.Enabled = false;

                        tsMaintenance.Add(tsMnu);

                        continue;

                    // Only sets the flag: one explored Fx device without a PRN profile later gets
                    // the graphic commissioning item.
                    case eKeyDeviceOperation.KEY_GRAPHIC_COMMISSIONING:

                        // Disabled TREND in the context menu when user selects more than one device
                        if (_bOneDeviceSelected == true && (_DeviceList[0] is IFxDevice) == true && _DeviceList[0].IsExplored == true && !(_DeviceList[0].N2Profile is IPRNCommProN2Profile))
                            bHandlePassThruTrend = true;

                        continue;

                    case eKeyDeviceOperation.KEY_SUBNET_OPEN:
                        // Subnet open applies only to a single master device.
                        if (_bOneDeviceSelected != true || (_DeviceList[0] is IFxMasterDevice) != true)
                            continue;

                        tsMnu = new ToolStripMenuItem();
                        tsMnu.Name = eKeyDeviceOperation.KEY_SUBNET_OPEN.ToString();
                        tsMnu.Text = Utils.GetTextFromKey(_rsM, eKeyDeviceOperation.KEY_SUBNET_OPEN.ToString());
                        tsMnu.Image = JALBERIO.FXCommProN2.UI.Properties.Resources.search;

                        // Clickable while online and pass-through is off, the opposite of the
                        // close item's condition, so at most one of the two is enabled.
                        if (_DeviceList[0].NetworkStatus == NetworkStatus.Online
                            && (_DeviceList[0] as IFxMasterDevice).IsPassThroughEnabled == false)
                            tsMnu.Click += new EventHandler(ActionDeviceOperationHandler);

                        else
                            tsMnu.Enabled = false;

                        tsPassthru.Add(tsMnu);

                        continue;

                    case eKeyDeviceOperation.KEY_SUBNET_CLOSE:
                        // Subnet close is also limited to a single master device.
                        if (_bOneDeviceSelected == true && (_DeviceList[0] is IFxMasterDevice) == true)
                        {
                            tsMnu = new ToolStripMenuItem();
                            tsMnu.Name = eKeyDeviceOperation.KEY_SUBNET_CLOSE.ToString();
                            tsMnu.Text = Utils.GetTextFromKey(_rsM, eKeyDeviceOperation.KEY_SUBNET_CLOSE.ToString());
                            tsMnu.Image = JALBERIO.FXCommProN2.UI.Properties.Resources.CloseSearch.ToBitmap();

                            // Clickable only while online, running or idle, and with pass-through
                            // on.
                            if (_DeviceList[0].NetworkStatus == NetworkStatus.Online
                                && ((_DeviceList[0] as IFxDevice).FxStatus == eRunMode.WORKING
                                    || (_DeviceList[0] as IFxDevice).FxStatus == eRunMode.IDLE)
                                && (_DeviceList[0] as IFxMasterDevice).IsPassThroughEnabled == true)
                                tsMnu.Click += new EventHandler(ActionDeviceOperationHandler);
                            else
                                tsMnu.Enabled = false;

                            tsPassthru.Add(tsMnu);

                        }

                        continue;
                }
            }


            // Groups are added in the order Application, Trend, Parameters, Firmware, which sets
            // their order in the menu.
            string strGrp = "";
            Image imgGrp;

            //--- APPLICATION GROUP ---
            strGrp = Utils.GetTextFromKey(_rsM, eDeviceCtxMenuGroup.KEY_CM_GRP_DEV_APPLICATION.ToString());
            imgGrp = JALBERIO.FXCommProN2.UI.Properties.Resources.application.ToBitmap();
            AddGroupToContextMenu(ref tsApplication, strGrp, imgGrp);

            //    --- TREND GROUP ---
            strGrp = Utils.GetTextFromKey(_rsM, eDeviceCtxMenuGroup.KEY_CM_GRP_DEV_TREND.ToString());
            imgGrp = JALBERIO.FXCommProN2.UI.Properties.Resources.TrendIco.ToBitmap();  //user picture
            AddGroupToContextMenu(ref tsTrend, strGrp, imgGrp);


            //    --- PARAMETERS GROUP ---
            strGrp = Utils.GetTextFromKey(_rsM, eDeviceCtxMenuGroup.KEY_CM_GRP_DEV_PARAMETERS.ToString());
            AddGroupToContextMenu(ref tsCommParameters, strGrp);

            //Firmware update
            strGrp = Utils.GetTextFromKey(_rsM, eDeviceCtxMenuGroup.KEY_CM_GRP_DEV_FIRMWARE.ToString());
            imgGrp = JALBERIO.FXCommProN2.UI.Properties.Resources.FwDownload.ToBitmap();  //user picture	
            AddGroupToContextMenu(ref tsFirmware, strGrp, imgGrp);

            // Places a separator ahead of the maintenance items, which are appended much later,
            // only when something precedes them and there is something to separate.
            if (_cxMenu.Items.Count != 0 && tsMaintenance.Count != 0)
                AddSeparatorToContextMenu();

            //----- ITEM MODIFICATION
            if (_bOneDeviceSelected == true)
            {
                // Explore profile is skipped for slaves, and for IOM Fx devices unless IOM
                // download is enabled; non-Fx devices pass the second test through the null check.
                if ((!(_DeviceList[0] is IFxSlaveDevice))
                    && ((_DeviceList[0] as IFxDevice) == null || !Utils.IsIOMDevice((_DeviceList[0] as IFxDevice).FamilyID) || _enableIomAppDownload))
                    AddExploreProfileItem();
                AddRenameItem();

                // Graphic commissioning needs a non-slave device and the flag set in the operation
                // loop.
                if (!(_DeviceList[0] is IFxSlaveDevice))
                    if (bHandlePassThruTrend == true)
                        AddGraphicCommissioningItem();

                ////--- ITEM Passthrough

                strGrp = Utils.GetTextFromKey(_rsM, eDeviceCtxMenuGroup.KEY_CM_GRP_DEV_PASSTHROUGH.ToString());
                imgGrp = JALBERIO.FXCommProN2.UI.Properties.Resources.PassThrough.ToBitmap();
                // Attach and detach are appended to the pass-through list before the group is
                // added, so they appear after open and close inside the same group.
                if (_bOneDeviceSelected == true && (_DeviceList[0] is IPassThroughDevice))
                    AddPassThroughAttachDeteach(ref tsPassthru);
                AddGroupToContextMenu(ref tsPassthru, strGrp, imgGrp);

                AddSeparatorToContextMenu();
            }

            // The watch template group is hidden when any selected device is not an Fx device or
            // is an IOM device.
            bool mustHideWatchTemplateMenu = false;
            foreach (IN2Device device in _DeviceList)
            {
                if (!(device is IFxDevice) || Utils.IsIOMDevice((device as IFxDevice).FamilyID))
                {
                    mustHideWatchTemplateMenu = true;
                    break;
                }
            }

            //group for the context menu related with watch template
            if (!mustHideWatchTemplateMenu)
            {
                strGrp = Utils.GetTextFromKey(_rsM, eDeviceCtxMenuGroup.KEY_CM_GRP_WATCH_TEMPLATE.ToString());
                imgGrp = JALBERIO.FXCommProN2.UI.Properties.Resources.Watch.ToBitmap();  //user picture

                // Items must be filled in before the group is built from the list.
                AddWatchTemplateItems(tsWatchTemplate);
                AddGroupToContextMenu(ref tsWatchTemplate, strGrp, imgGrp);
                AddSeparatorToContextMenu();
            }


            //Maintenance items are at the end of the context menu
            AddItemsToContextMenu(ref tsMaintenance);


            // Removal is offered only when multi-device handling is on and the first device is not
            // a pass-through device.
            if (_bHandleMultiDevice && !(_DeviceList[0] is IPassThroughDevice))
            {
                // Avoids a leading separator when the menu is still empty.
                if (_cxMenu.Items.Count != 0)
                    AddSeparatorToContextMenu();

                // The remove item is always enabled.
                AddRemoveDeviceItem();
            }
        }

        /// <summary>
        /// check if the current selected devices match each other
        /// </summary>
        /// <returns></returns>
        private bool CheckDevicesConsistency()
        {
            // The first Fx device's family ID and operation count become the reference every later
            // device is compared against.
            string strFamilyId = "";
            int iNbOperation = 0;
            bool bAreAllSelectedDevicesMatched = true;

            // Any non-Fx device makes the result false at once; an empty list returns true.
            foreach (IN2Device dev in _DeviceList)
            {
                if (!(dev is IFxDevice))
                {
                    bAreAllSelectedDevicesMatched = false;
                    break;
                }

                if (strFamilyId == "")
                {
                    strFamilyId = (dev as IFxDevice).FamilyID;
                    iNbOperation = dev.SupportedOperations.Count;
                }
                else if ((dev as IFxDevice).FamilyID != strFamilyId || dev.SupportedOperations.Count != iNbOperation)
                {
                    bAreAllSelectedDevicesMatched = false;
                    break;
                }
            }

            return bAreAllSelectedDevicesMatched;
        }

        /// Indicates if whole devices support a file type
        /// <param name="FileType">Indicates the file type Id to check</param> 
        /// <returns>Value "True" if whole devices support the file type</returns>
        private bool IsFileTypeSupportedByWholeDevices(eJalberioFileTypeID FileType)
        {
            // Every device must have a file system, and its SupportedFileType must contain a pair
            // whose key is FileType; the first device failing either test returns false.
            foreach (IFxDevice device in _DeviceList)
            {
                if (device.FileSystem == null)
                    return false;

                bool bFinded = false;
                // Linear scan of the key/value pairs; only the key is compared, the string value
                // is ignored.
                foreach (KeyValuePair<eJalberioFileTypeID, string> pair in device.FileSystem.SupportedFileType)
                {
                    if (pair.Key == FileType)
                    {
                        bFinded = true;
                        break;
                    }
                }

                if (!bFinded)
                    return false;
            }


            return true;
        }

        /// <summary> Indicates if a device supports an operation </summary> 
        /// <param name="DeviceOperation">Indicates the operation to check</param> 
        /// <returns>Value "True" if whole devices support the operation</returns>
        private bool IsOperationSupportedByWholeDevices(eKeyDeviceOperation DeviceOperation)
        {
            // Starts at index 1 because the caller already takes DeviceOperation from device 0's
            // list; with a single device the loop is empty and the result is true.
            for (int i = 1; i < _DeviceList.Count; i++)
            {
                bool bFinded = false;

                foreach (eKeyDeviceOperation PossibleOperation in _DeviceList[i].SupportedOperations)
                {
                    if (DeviceOperation == PossibleOperation)
                    {
                        bFinded = true;
                        break;
                    }
                }
                // One device lacking the operation is enough to exclude it from the menu.
                if (!bFinded)
                    return false;
            }

            return true;
        }

        /// <summary>
        /// Added directly to the menu rather than to a group, right after the rename item.
        /// </summary>
        private void AddGraphicCommissioningItem()
        {
            ToolStripMenuItem MyItem = new ToolStripMenuItem();
            MyItem.Name = eKeyDeviceOperation.KEY_GRAPHIC_COMMISSIONING.ToString();
            MyItem.Text = Utils.GetTextFromKey(_rsM, eKeyDeviceOperation.KEY_GRAPHIC_COMMISSIONING.ToString());
            MyItem.Image = JALBERIO.FXCommProN2.UI.Properties.Resources.Skinstudio.ToBitmap();

            // Clickable only when the first device is online and already explored; otherwise shown
            // disabled with no handler.
            if (_DeviceList[0].NetworkStatus == NetworkStatus.Online && _DeviceList[0].IsExplored == true)
            {
                MyItem.Click += new EventHandler(ActionDeviceOperationHandler);
                MyItem.Enabled = true;
            }
            else
            {
                MyItem.Enabled = false;
            }

            AddItemToContextMenu(ref MyItem);
        }

        /// <summary>
        /// Only called for a single selection; the result depends on the first device alone.
        /// </summary>
        private void AddExploreProfileItem()
        {
            ToolStripMenuItem MyItem = new ToolStripMenuItem();
            MyItem.Name = eDeviceCtxMenuUiOPerations.KEY_CM_DEV_EXPLORE_PROFILE.ToString();
            MyItem.Text = Utils.GetTextFromKey(_rsM, eDeviceCtxMenuUiOPerations.KEY_CM_DEV_EXPLORE_PROFILE.ToString());
            MyItem.Image = JALBERIO.FXCommProN2.UI.Properties.Resources.network_find;

            bool enabled = false;
            // Enabled cases: an online Fx device with a PRN profile; an online Fx device without
            // one that is not yet explored and is WORKING; any online third-party device.
            // Everything else stays disabled.
            if (_DeviceList[0].NetworkStatus == NetworkStatus.Online)
            {
                if (_DeviceList[0] is IFxDevice)
                {
                    if (!(_DeviceList[0].N2Profile is IPRNCommProN2Profile))
                    {
                        if (!_DeviceList[0].IsExplored && (_DeviceList[0] as IFxDevice).FxStatus == eRunMode.WORKING)
                            enabled = true;
                    }
                    else
                        enabled = true;
                }
                else if (_DeviceList[0] is I3rdPartyDevice)
                {
                    enabled = true;
                }
            }

            MyItem.Enabled = enabled;
            if (enabled)
            {
                // The handler is attached only when enabled.
                MyItem.Click += new EventHandler(ActionUIDeviceOperationHandler);
            }

            AddItemToContextMenu(ref MyItem);
        }

        /// <summary>
        /// Handler maps this item to DeviceRemove.
        /// </summary>
        private void AddRemoveDeviceItem()
        {
            ToolStripMenuItem MyItem = new ToolStripMenuItem();
            MyItem.Name = eDeviceCtxMenuUiOPerations.KEY_CM_DEV_REMOVE_DEVICE.ToString();
            MyItem.Text = Utils.GetTextFromKey(_rsM, eDeviceCtxMenuUiOPerations.KEY_CM_DEV_REMOVE_DEVICE.ToString());
            MyItem.Image = JALBERIO.FXCommProN2.UI.Properties.Resources.remove;
            MyItem.Click += new EventHandler(ActionUIDeviceOperationHandler);

            AddItemToContextMenu(ref MyItem);
        }

        /// <summary>
        /// Always enabled; the handler maps this item to ShowDetailsView.
        /// </summary>
        private void AddShowDetailsItem()
        {
            ToolStripMenuItem MyItem = new ToolStripMenuItem();
            MyItem.Name = eDeviceCtxMenuUiOPerations.KEY_CM_DEV_SHOW_DETAILS.ToString();
            MyItem.Text = Utils.GetTextFromKey(_rsM, eDeviceCtxMenuUiOPerations.KEY_CM_DEV_SHOW_DETAILS.ToString());
            MyItem.Image = JALBERIO.FXCommProN2.UI.Properties.Resources.notepad;
            MyItem.Click += new EventHandler(ActionUIDeviceOperationHandler);

            AddItemToContextMenu(ref MyItem);
        }

        /// <summary>
        /// Disabled, with no handler attached, while the first device is offline.
        /// </summary>
        private void AddRenameItem()
        {
            ToolStripMenuItem MyItem = new ToolStripMenuItem();
            MyItem.Name = eDeviceCtxMenuUiOPerations.KEY_CM_DEV_RENAME.ToString();
            MyItem.Text = Utils.GetTextFromKey(_rsM, eDeviceCtxMenuUiOPerations.KEY_CM_DEV_RENAME.ToString());
            MyItem.Image = JALBERIO.FXCommProN2.UI.Properties.Resources.edit;

            if (_DeviceList[0].NetworkStatus == NetworkStatus.Online)
                MyItem.Click += new EventHandler(ActionUIDeviceOperationHandler);

            else
                MyItem.Enabled = false;


            AddItemToContextMenu(ref MyItem);
        }


        /// <summary>
        /// Appends the define and apply template items, in that order, to the list the caller then
        /// turns into the watch template group.
        /// </summary>
        private void AddWatchTemplateItems(List<ToolStripItem> tsWatchTemplate)
        {
            bool enabled = false;
            //define template IhM
            ToolStripMenuItem setcurTemplateItem = new ToolStripMenuItem();

            // Defining a template needs exactly one online device.
            if (_DeviceList.Count == 1 && _DeviceList[0].NetworkStatus == NetworkStatus.Online)
            {
                enabled = true;
            }
            setcurTemplateItem.Name = eDeviceCtxMenuUiOPerations.KEY_CM_DEV_DEFINE_TEMPLATE.ToString();
            setcurTemplateItem.Text = Utils.GetTextFromKey(_rsM, eDeviceCtxMenuUiOPerations.KEY_CM_DEV_DEFINE_TEMPLATE.ToString());
            setcurTemplateItem.Image = JALBERIO.FXCommProN2.UI.Properties.Resources.NewWatch.ToBitmap();
            setcurTemplateItem.Enabled = enabled;
            // The handler is attached even when disabled; a disabled WinForms item does not raise
            // Click, so Enabled alone gates the action.
            setcurTemplateItem.Click += new EventHandler(ActionUIDeviceOperationHandler);
            tsWatchTemplate.Add(setcurTemplateItem);

            //map selected device with the template IHM
            setcurTemplateItem = new ToolStripMenuItem();
            enabled = false;
            //check if we can map the device with the template
            if (_uiWatchTemplateMngr != null)
            {
                enabled = true;
                if (_uiWatchTemplateMngr.ExistTemplate)
                {
                    if (_DeviceList.Count > 1)
                        foreach (IN2Device dev in _DeviceList)
                        {
                            // One failing device disables the item for the whole selection.
                            if (dev.NetworkStatus != NetworkStatus.Online ||
                                _uiWatchTemplateMngr.IsDeviceAppliedOnTemplate(dev.N2Address) == true ||
                                dev.IsExplored == false)
                            {
                                enabled = false;
                                break;
                            }
                        }
                    else
                        enabled = (_DeviceList[0].NetworkStatus == NetworkStatus.Online && _uiWatchTemplateMngr.IsDeviceAppliedOnTemplate(_DeviceList[0].N2Address) == false);
                }
                else
                    enabled = false;

            }
            setcurTemplateItem.Name = eDeviceCtxMenuUiOPerations.KEY_CM_DEV_APPLY_TEMPLATE.ToString();
            setcurTemplateItem.Text = Utils.GetTextFromKey(_rsM, eDeviceCtxMenuUiOPerations.KEY_CM_DEV_APPLY_TEMPLATE.ToString());
            setcurTemplateItem.Image = JALBERIO.FXCommProN2.UI.Properties.Resources.apply.ToBitmap();
            setcurTemplateItem.Enabled = enabled;
            setcurTemplateItem.Click += new EventHandler(ActionUIDeviceOperationHandler);
            tsWatchTemplate.Add(setcurTemplateItem);
        }

        /// <summary>
        /// The caller's list receives attach then detach; both items are always added, only their
        /// enablement varies.
        /// </summary>
        private void AddPassThroughAttachDeteach(ref List<ToolStripMenuItem> tsPassthru)
        {
            ToolStripMenuItem MyItem = null;

            MyItem = new ToolStripMenuItem();
            MyItem.Name = eKeyDeviceOperation.KEY_SUBNET_ATTACH_DEVICE.ToString();
            MyItem.Text = Utils.GetTextFromKey(_rsM, eKeyDeviceOperation.KEY_SUBNET_ATTACH_DEVICE.ToString());
            MyItem.Image = JALBERIO.FXCommProN2.UI.Properties.Resources.Attached.ToBitmap();

            // Attach is clickable when the device is online, not yet attached and reports itself
            // attachable.
            if (_DeviceList[0].NetworkStatus == NetworkStatus.Online
                && (_DeviceList[0].IsAttached == false)
                && (_DeviceList[0] as IPassThroughDevice).IsAttachable == true)
            {
                MyItem.Click += new EventHandler(ActionDeviceOperationHandler);
            }
            else
            {
                MyItem.Enabled = false;
            }

            tsPassthru.Add(MyItem);
            MyItem = new ToolStripMenuItem();
            MyItem.Name = eKeyDeviceOperation.KEY_SUBNET_DETACH_DEVICE.ToString();
            MyItem.Text = Utils.GetTextFromKey(_rsM, eKeyDeviceOperation.KEY_SUBNET_DETACH_DEVICE.ToString());
            MyItem.Image = JALBERIO.FXCommProN2.UI.Properties.Resources.Detached.ToBitmap();

            // Detach is clickable for an online, attached device that is not a slave.
            if (!(_DeviceList[0] is IFxSlaveDevice) && _DeviceList[0].NetworkStatus == NetworkStatus.Online && _DeviceList[0].IsAttached == true)
            {
                MyItem.Click += new EventHandler(ActionDeviceOperationHandler);
            }
            else
            {
                MyItem.Enabled = false;
            }

            tsPassthru.Add(MyItem);

        }



        /// <summary>
        /// Click handler for items named after eKeyDeviceOperation; does nothing when no callback
        /// is set.
        /// </summary>
        private void ActionDeviceOperationHandler(object sender, EventArgs e)
        {
            ToolStripMenuItem MyItem = null;
            if (_PerformSelectedOperation != null)
            {

                MyItem = sender as ToolStripMenuItem;

                // Enum.Parse throws if the Name is not a member of eKeyDeviceOperation, so every
                // item wired here must be named from that enum.
                switch ((eKeyDeviceOperation)Enum.Parse(typeof(eKeyDeviceOperation), MyItem.Name))
                {

                    case eKeyDeviceOperation.KEY_TIME_SYNC:
                        _PerformSelectedOperation.Invoke(eUIOperationType.SendTimeSynch);
                        return;

                    case eKeyDeviceOperation.KEY_STD_DOWNLOAD_APPLICATION:
                        _PerformSelectedOperation.Invoke(eUIOperationType.DownloadStdApplication);
                        return;
                    // Both download keys lead to the same UI operation.
                    case eKeyDeviceOperation.KEY_FTP_DOWNLOAD_APPLICATION:
                        _PerformSelectedOperation.Invoke(eUIOperationType.DownloadStdApplication);
                        return;
                    case eKeyDeviceOperation.KEY_UPLOAD_APPLICATION:
                        _PerformSelectedOperation.Invoke(eUIOperationType.UploadApplication);
                        return;

                    case eKeyDeviceOperation.KEY_GRAPHIC_COMMISSIONING:
                        _PerformSelectedOperation.Invoke(eUIOperationType.GraphicCommissioning);
                        return;

                    case eKeyDeviceOperation.KEY_TREND_UPLOAD:
                        _PerformSelectedOperation.Invoke(eUIOperationType.UploadTrend);
                        return;

                    case eKeyDeviceOperation.KEY_SUBNET_OPEN:
                        _PerformSelectedOperation.Invoke(eUIOperationType.OpenSubNet);
                        return;

                    case eKeyDeviceOperation.KEY_SUBNET_CLOSE:
                        _PerformSelectedOperation.Invoke(eUIOperationType.CloseSubNet);
                        return;

                    case eKeyDeviceOperation.KEY_SUBNET_ATTACH_DEVICE:
                        _PerformSelectedOperation.Invoke(eUIOperationType.AttachDevice);
                        return;

                    case eKeyDeviceOperation.KEY_SUBNET_DETACH_DEVICE:
                        _PerformSelectedOperation.Invoke(eUIOperationType.DetachDevice);
                        return;

                    case eKeyDeviceOperation.KEY_DOWNLOAD_FW:
                        _PerformSelectedOperation.Invoke(eUIOperationType.DownloadFw);
                        return;

                    // A valid operation with no mapping here raises an ApplicationException
                    // carrying the item's text.
                    default:
                        {
                            throw new ApplicationException(MyItem.Text + ": not found");
                        }
                }
            }
        }

        /// <summary>
        /// Click handler for items named after eDeviceCtxMenuUiOPerations; same parse-then-dispatch
        /// pattern as ActionDeviceOperationHandler.
        /// </summary>
        private void ActionUIDeviceOperationHandler(object sender, EventArgs e)
        {
            ToolStripMenuItem MyItem = null;
            if (_PerformSelectedOperation != null)
            {
                MyItem = sender as ToolStripMenuItem;

                switch ((eDeviceCtxMenuUiOPerations)Enum.Parse(typeof(eDeviceCtxMenuUiOPerations), MyItem.Name))
                {
                    case eDeviceCtxMenuUiOPerations.KEY_CM_DEV_EXPLORE_PROFILE:
                        _PerformSelectedOperation.Invoke(eUIOperationType.ExploreProfile);
                        return;

                    case eDeviceCtxMenuUiOPerations.KEY_CM_DEV_START_APP:
                        _PerformSelectedOperation.Invoke(eUIOperationType.StartApp);
                        return;

                    case eDeviceCtxMenuUiOPerations.KEY_CM_DEV_STOP_APP:
                        _PerformSelectedOperation.Invoke(eUIOperationType.StopApp);
                        return;

                    case eDeviceCtxMenuUiOPerations.KEY_CM_DEV_REMOVE_DEVICE:
                        _PerformSelectedOperation.Invoke(eUIOperationType.DeviceRemove);
                        return;

                    case eDeviceCtxMenuUiOPerations.KEY_CM_DEV_SHOW_DETAILS:
                        _PerformSelectedOperation.Invoke(eUIOperationType.ShowDetailsView);
                        return;

                    case eDeviceCtxMenuUiOPerations.KEY_CM_DEV_RENAME:
                        _PerformSelectedOperation.Invoke(eUIOperationType.DeviceRename);
                        return;

                    case eDeviceCtxMenuUiOPerations.KEY_CM_DEV_DEFINE_TEMPLATE:
                        _PerformSelectedOperation.Invoke(eUIOperationType.DefineTemplate);
                        return;

                    case eDeviceCtxMenuUiOPerations.KEY_CM_DEV_APPLY_TEMPLATE:
                        _PerformSelectedOperation.Invoke(eUIOperationType.ApplyTemplate);
                        return;

                    // Maps to the same UI operation as the graphic commissioning device operation.
                    case eDeviceCtxMenuUiOPerations.KEY_CM_DEV_SKIN:
                        _PerformSelectedOperation.Invoke(eUIOperationType.GraphicCommissioning);
                        return;


                    // Reached only by a member without a case, reported with the item's text.
                    default:
                        {
                            throw new ApplicationException(MyItem.Text + ": not found");
                        }
                }
            }
        }
    }
}
