/*
 * Shared base for the hardware-object grids. It holds the column layout constants, a
 * ChannelsDeployer that lists an object's scanning channels, and the IOMs the selected device can
 * use, and from these it builds the cell types, values and styles that subclasses return per
 * column. Subclasses supply rows through DoLoadGrid, which the constructor calls, and route user
 * edits to UpdateObjectChannel or UpdateObjectLoacation. A location change releases the channel
 * held on the old IOM, reserves one on the new IOM and moves the object to the first free scanning
 * channel. GetChannelStatus scans every object in the context's container for clashes on the same
 * physical channel, and RefreshRow reapplies that status to every row.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using JALBERIO.Common.Application;
using JALBERIO.Common.Devices;
using JALBERIO.Common.Objects;
using JALBERIO.Common.Types;
using JALBERIO.FXBuilder.Express.Server.HwObjects;
using JALBERIO.FXBuilder.Plugins.Express.Server;
using JALBERIO.FXBuilder.Plugins.Express.Server.IOM;
using JALBERIO.FXBuilder.Plugins.Express.UI.UserControls;
using JALBERIO.UI.UserControls.TableDataGridView;
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.FXBuilder.Plugins.Express.UI.UserControls
{
    /// <summary>
    /// Derived from BaseGridModel, this class is handling the grid data
    /// </summary>
    internal abstract class HwBaseGridModel : BaseGridModel
    {
        /// <summary>
        /// Window width of Object Name Column
        /// </summary>
        protected const int K_OBJECT_NAME_COLUMN_WIDTH = 170;

        /// <summary>
        /// Window width of Channel Column
        /// </summary>
        protected const int K_CHANNEL_COLUMN_WIDTH = 110;

        /// <summary>
        /// Column widths and the captions below are passed by subclasses in the same column order
        /// as their index constants.
        /// </summary>
        protected const int K_LOCALIZATION_COLUMN_WIDTH = 160;

        protected const int K_CHANNELTYPE_COLUMN_WIDTH = 50;

        protected const int K_SENSOR_TYPE_COLUMN_WIDTH = 160;

        protected const int K_UNITS_COLUMN_WIDTH = 40;

        protected const int K_WARNING_COLUMN_WIDTH = 40;

        protected const string K_LOCALIZATION_COLUMN_CAPTION = "Device";

        protected const string K_OBJECT_NAME_COLUMN_CAPTION = "Object Name";

        protected const string K_CHANNEL_COLUMN_CAPTION = "Channel Number";

        protected const string K_CHANNELTYPE_COLUMN_CAPTION = "Channel Type";

        protected const string K_SENSOR_TYPE_COLUMN_CAPTION = "Sensor Type";

        protected const string K_ACTUATOR_TYPE_COLUMN_CAPTION = "Actuator Type";

        protected const string K_UNITS_COLUMN_CAPTION = "Units";

        protected const string K_WARNING_COLUMN_CAPTION = "Status";

        /// <summary>
        /// All iom that are made for the same device
        /// </summary>
        protected JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IOMApplicationModel> m_UsableIOMs = null;

        /// <summary>
        /// Selects the scanning channels of an object
        /// </summary>
        protected ChannelsDeployer m_ChannelDeployer = null;
        /// <summary>
        /// Column whose value RefreshRow recomputes on every row; subclasses set it to their status
        /// column.
        /// </summary>
        private int m_warningColumn;

        internal abstract void UpdateObjectStatus(BaseHwObj oObj, object value);

        internal abstract int GetChannelColumnIndex();

        /// <summary>
        /// Called from the constructor after the deployer and IOM list are set, so overrides run
        /// before any derived constructor body and can rely only on base state.
        /// </summary>
        protected abstract void DoLoadGrid(HwObjectsContainer hwObjectsContainer);

        /// <summary>
        /// BaseGridModel constructor
        /// </summary>
        /// <param name="oWrappedGrid">Grid to handle</param>
        /// <param name="columns">Column count</param>
        public HwBaseGridModel(ExpressContext oContext, JALBERIOGrid oWrappedGrid, int columns,
            string[] aColumnsHeaders, int[] aColumnsWidth, eChannelType chType, eChannelDirection chDirection, int warningColumn)
            : base(oContext, oWrappedGrid, columns, aColumnsHeaders, aColumnsWidth)
        {            
            // Created before DoLoadGrid runs, because subclasses use it while loading and sorting
            // rows.
            m_ChannelDeployer = new ChannelsDeployer(oContext);

            m_warningColumn = warningColumn;

            JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IDeviceApplication> devAppls = oContext.ApplicationTemplate.DeviceApplications;
            IDevice device = devAppls[0].Device;

            // When this is null, GetLocalizationCell shows a plain text cell instead of IOM
            // choices.
            m_UsableIOMs = oContext.SelectedDeviceIOM.IOMs;

            DoLoadGrid(oContext.HwObjectContainer);
        }

        /// <summary>
        /// If any other input or output in particular iom is mapped into physical channel
        /// FE3 device have channel 1 free in port 0
        /// and port 0 port connector D1 is mapped to tn while port 0 connector D2 is mapped to tn as well
        /// Current Object is D1
        /// Find if there is any other object which is connected to tn port 0
        /// If tn port 1 was free means current object connected to tn port 0 is one ..
        /// But port 0 channel one is already mapped to port 1 connector D2 to tn..
        /// Hence it is marked as Error.
        /// </summary>
        /// <returns>whether given channel valid</returns>
        internal bool IsValidChannel(BaseHwObj curretntHwObj)
        {
            // Only Error makes the channel invalid; a Warning, which is a clash on the device
            // itself, still counts as valid.
            return (GetChannelStatus(curretntHwObj) != eWarningState.Error);
        }
        #region Grid Management Methods

        protected object GetUIChannel(JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IChannel> scanningChannels, int numCh)
        {
            // Wrapped so that the value equals, through UIChannel.Equals, the item GetChannelsCell
            // built for the same channel.
            IChannel ch = scanningChannels.Find(delegate(IChannel ch1) {return ch1.ChannelNumber == numCh; });
            return new UIChannel(ch);
        }

        /// <summary>
        /// Check the warning state of an object.
        /// If any other object on the same device or iom is mapped to the same
        /// physical destination and channel, the object gets a warning.
        /// When the object is on an iom, the warning becomes an error.
        /// </summary>
        /// <param name="currentHwObj"></param>        
        protected eWarningState GetChannelStatus(BaseHwObj currentHwObj)
        {
            bool checkFlag = false;
            int currentExtDevice = currentHwObj.ExternalIndex;
            int phisCh = currentHwObj.GetChannel(currentHwObj.MappedChannelIndex);
            // Two objects clash when they share the IOM physical destination, the mapped channel
            // number and the external index; the first clash found ends the search.
            foreach (BaseHwObj hwObj in m_context.HwObjectContainer.AllHwObjects)
            {
                if ((hwObj != currentHwObj) &&
                    (hwObj.IOMPhysicalDestinationChannel == currentHwObj.IOMPhysicalDestinationChannel) &&
                    (hwObj.GetChannel(hwObj.MappedChannelIndex) == phisCh) &&
                    hwObj.ExternalIndex == currentExtDevice)
                {
                    checkFlag = true;
                    break;
                }
            }
            eWarningState internalWarningState = checkFlag ? eWarningState.Warning : eWarningState.None;
            if (internalWarningState == eWarningState.Warning)
            {
                // A clash for an object on an IOM is an Error, while the same clash for a device
                // object is only a Warning.
                if (currentHwObj.Localization == eObjectLocalization.IOM) internalWarningState = eWarningState.Error;
            }
            return internalWarningState;
        }

        protected void RecalculateChannel(eObjectLocalization originalLocation, int originalIndex, BaseHwObj oHwObj)
        {
            // Releases the destination the object held on its previous IOM, using the destination
            // still stored on the object before it is changed below.
            if (originalLocation == eObjectLocalization.IOM)
            {
                IOMApplicationModel iomPrevious = this.m_context.SelectedDeviceIOM.IOMs[originalIndex];
                iomPrevious.ReleaseChannel(oHwObj.IOMDestinationChannel);
            }

            // Any non-device location reserves a destination on the IOM at the object's new
            // ExternalIndex.
            if (oHwObj.Localization != eObjectLocalization.Device)
            {
                IOMApplicationModel connextionType = this.m_context.SelectedDeviceIOM.IOMs[oHwObj.ExternalIndex];
                // For DI objects the destination is picked before UseChannel reserves it, so the
                // reservation matches the type set here.
                if (oHwObj is DI)
                {
                    DI diObj = (DI)oHwObj;
                    if ((connextionType.GetFreeChannels(eObjectType.DI) == 0) && (!diObj.HasFixedChannel)) //No more free UI channels, should switch to IN-CNTR
                    {
                        diObj.IOMDestinationChannel = eObjectType.DI_IC;
                    }
                    else if (diObj.WrappedObject.SwID.Equals("O_INPCNTR_ID", StringComparison.InvariantCultureIgnoreCase)) //While IN-CNTR then connection is always CNTR
                    {
                        diObj.IOMDestinationChannel = eObjectType.Counter;//In case of UI connections, OI objects should have its destination always CNTR
                    }
                    else
                    {
                        diObj.IOMDestinationChannel = eObjectType.DI;//We recover the connection value
                    }
                }
                connextionType.UseChannel(oHwObj.IOMDestinationChannel);
            }

            JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IChannel> scanningChannels = m_ChannelDeployer.GetScanningChannels(oHwObj);
            int newChannelValue = 0;
            // Takes the first scanning channel not in use. If every channel is in use, the loop
            // ends on the last channel's number; with no scanning channels the value stays 0.
            // Example: channels 1 (in use), 2 (free), 3 gives 2.
            foreach (IChannel ch in scanningChannels)
            {
                newChannelValue = ch.ChannelNumber;
                if (!ch.InUse)
                {
                    break;
                }
            }
            oHwObj.SetChannel(oHwObj.MappedChannelIndex, newChannelValue);
        }

        /// <summary>
        /// Sets the editable style on a combo box cell with more than one item
        /// </summary>
        protected void SetComboStyle(JALBERIOGridCellStyle style, DataGridViewCell dataGridViewCell)
        {
            DataGridViewComboBoxCell cell = dataGridViewCell as DataGridViewComboBoxCell;
            // Non-combo cells and combos with zero or one item keep the base style, so only real
            // choices look editable.
            if (cell != null && cell.Items.Count > 1)
            {
                SetEditableStyle(style);
            }
        }

        protected DataGridViewCell GetLocalizationCell(BaseHwObj oHwObj)
        {
            DataGridViewCell cell = null;
            if (m_UsableIOMs == null)
            {
                //this grid doesn't have any IOMs available
                cell = new DataGridViewTextBoxCell();
            }
            else
            {
                // The options are the device name (unless IOM-fixed) followed by one label per
                // usable IOM (unless device-fixed). IOMs are numbered from 1, so label "#n" maps
                // back to IOM index n-1 in UpdateObjectLoacation and matches GetLocalizationValue.
                List<string> optionsIOM = new List<string>();
                if (!oHwObj.IsIOMFixed)
                {
                    optionsIOM.Add(oHwObj.Device);
                }
                if (!oHwObj.IsDeviceFixed)
                {
                    int usableIOMCount = 1;
                    foreach (IOMApplicationModel iom in m_UsableIOMs)
                    {
                        optionsIOM.Add(iom.ToString() + " #" + usableIOMCount);
                        usableIOMCount++;
                    }
                }

                // A single option, or none, gives a read-only text cell.
                if (optionsIOM.Count > 1)
                {
                    cell = new DataGridViewComboBoxCell();
                    DataGridViewComboBoxCell comboCell = (DataGridViewComboBoxCell)cell;

                    foreach (object item in optionsIOM)
                    {
                        comboCell.Items.Add(item);
                    }
                }
                else
                {
                    cell = new DataGridViewTextBoxCell();
                }
            }

            return cell;
        }

        protected DataGridViewCell GetChannelsCell(IEnumerable scanningChannels)
        {
            // Each item is a UIChannel, so it shows the trimmed description and equals the value
            // returned by GetUIChannel.
            DataGridViewCell cell = new DataGridViewComboBoxCell();
            DataGridViewComboBoxCell comboCell = (DataGridViewComboBoxCell)cell;
            foreach (IChannel ch in scanningChannels)
            {
                comboCell.Items.Add(new UIChannel(ch));
            }

            return cell;
        }

        protected List<IExternalDeviceType> GetValidSetups(BaseHwObj oHwObj, IEnumerable scanningChannels)
        {
            List<IExternalDeviceType> validSetups = new List<IExternalDeviceType>();
            eChannelType chType = oHwObj.ChannelType;
            // An IOM object whose channel type is Thirdstate is matched against analog external
            // types.
            if (oHwObj.Localization == eObjectLocalization.IOM && (chType == eChannelType.Thirdstate))
            {
                chType = eChannelType.Analog;
            }

            foreach (IChannel ch in scanningChannels)
            {
                // Only the channel the object is currently mapped to contributes setups.
                if (ch.ChannelNumber == oHwObj.GetChannel(oHwObj.MappedChannelIndex))
                {
                    JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IExternalDeviceType> externals = new ReadOnlyList<IExternalDeviceType>(ch.SupportedExternalDeviceTypes);
                    AI oAi = oHwObj as AI;
                    // For an AI with an IntersectionMap, this keeps only analog external types
                    // whose FwId appears as a state value in that map.
                    if (oAi != null && oAi.IntersectionMap != null)
                    {
                        externals = externals.FindAll(delegate(IExternalDeviceType ext)
                        {
                            IAnalogExternalDeviceType aExt = ext as IAnalogExternalDeviceType;
                            return
                                aExt != null &&
                                (oAi.IntersectionMap.Find(delegate(IState st) { return st.Value == aExt.FwId; }) != null);
                        });
                    }

                    foreach (IExternalDeviceType ext in externals)
                    {
                        // Keeps types whose mapped channel type equals the object's channel type
                        // as adjusted above.
                        if (ext.MappedChannelInfo.Type == chType)
                        {
                            validSetups.Add(ext);
                        }
                    }
                }
            }

            return validSetups;
        }

        protected DataGridViewCell GetSetupCell(BaseHwObj oHwObj, IEnumerable scanningChannels)
        {
            DataGridViewCell cell;
            List<IExternalDeviceType> validSetups = GetValidSetups(oHwObj, scanningChannels);
            // Exactly one valid setup shows as text; zero or several give a combo box, which is
            // empty when there are zero.
            if (validSetups.Count == 1)
            {
                cell = new DataGridViewTextBoxCell();
            }
            else
            {
                cell = new DataGridViewComboBoxCell();
                DataGridViewComboBoxCell comboCell = (DataGridViewComboBoxCell)cell;
                foreach (IExternalDeviceType extType in validSetups)
                {
                    comboCell.Items.Add(extType);
                }
            }

            return cell;
        }

        protected object GetLocalizationValue(BaseHwObj oHwObj)
        {
            object obj = null;
            if (oHwObj.Localization == eObjectLocalization.Device)
            {
                obj = oHwObj.Device;
            }
            else
            {
                // IOM labels are numbered from 1, so ExternalIndex 0 shows as "... #1", matching
                // the labels from GetLocalizationCell.
                obj = m_context.SelectedDeviceIOM.IOMs[oHwObj.ExternalIndex].ToString() + " #" + (oHwObj.ExternalIndex + 1);
            }

            return obj;
        }

        protected object GetSetupValue(BaseHwObj oHwObj, List<IExternalDeviceType> validSetups)
        {
            object obj = null;
            IEnumValue sValue = oHwObj.GetSetup(oHwObj.MappedChannelIndex);
            // With no stored setup the value stays null and nothing is written back.
            if (sValue != null)
            {
                int fwId = sValue.ToState().Value;
                obj = validSetups.Find(delegate(IExternalDeviceType t)
                {
                    return ((IAnalogExternalDeviceType)t).FwId == fwId;
                });

                // A stored setup that is no longer valid on the new channel is replaced by the
                // first valid one and written back; with no valid setups the value stays empty.
                if (obj == null && validSetups.Count > 0)
                {
                    obj = validSetups[0];
                    oHwObj.SetSetup(oHwObj.MappedChannelIndex, ((IAnalogExternalDeviceType)obj).FwId);
                }
            }

            return obj;
        }       

        protected void UpdateObjectChannel(BaseHwObj oHwObj, int chNumber)
        {
            oHwObj.SetChannel(oHwObj.MappedChannelIndex, -1);
            //The setup is cached now, so this order is mandatory in order to conserve the last setup
            oHwObj.SetChannel(oHwObj.MappedChannelIndex, chNumber);
        }

        protected void UpdateObjectLoacation(BaseHwObj oHwObj, string sLocation)
        {
            eObjectLocalization originalLocation = oHwObj.Localization;
            int originalIndex = oHwObj.ExternalIndex;

            // The channel is cleared before the location changes; RecalculateChannel assigns a new
            // one afterwards.
            oHwObj.SetChannel(oHwObj.MappedChannelIndex, -1);

            // The number after "#" is 1-based, so "X #2" selects IOM index 1; text without "#"
            // moves the object to the device with ExternalIndex -1.
            int selectedIom = sLocation.IndexOf("#");
            if (selectedIom >= 0) //IOM
            {
                int iomIndex = Int32.Parse(sLocation.Substring(selectedIom + 1)) - 1;
                oHwObj.ExternalIndex = iomIndex;
                oHwObj.SetLocalization(eObjectLocalization.IOM, m_context.SelectedDeviceIOM.IOMs[iomIndex].SupportedIOMChannels);
                RecalculateChannel(originalLocation, originalIndex, oHwObj);
            }
            else
            {
                //This object will be Device
                oHwObj.ExternalIndex = -1;
                oHwObj.SetLocalization(eObjectLocalization.Device, m_context.SelectedDeviceIOM.FxDevice.SupportedChannels);
                RecalculateChannel(originalLocation, originalIndex, oHwObj);
            }
        }

        public override void RefreshRow(JALBERIOGridRow oJALBERIOGridRow)
        {
            // Every row's status is recomputed, not just the given row's, because a change to one
            // object can create or clear a clash for others on the same channel.
            foreach (JALBERIOGridRow row in m_Grid.Rows)
            {
                row.Cells[m_warningColumn].Value = GetValue(row, m_warningColumn);
            }
        }
        #endregion


        /// <summary>
        /// Wraps a channel for combo display and value matching; equality and hash follow the
        /// wrapped channel, so two wrappers of one channel are equal.
        /// </summary>
        public class UIChannel
        {
            private IChannel m_channel;

            public UIChannel(IChannel ch)
            {
                m_channel = ch;
            }

            public int NumChannel
            {
                get
                {
                    return m_channel.ChannelNumber;
                }
            }

            public override bool Equals(object obj)
            {
                UIChannel uicObj = obj as UIChannel;
                return
                    (uicObj != null) &&
                    m_channel.Equals(uicObj.m_channel);
            }

            public override int GetHashCode()
            {
                return m_channel.GetHashCode();
            }

            public override String ToString()
            {
                // Drops everything before the first digit of the description, so "AI 3" shows as
                // "3"; a description with no digit is shown whole.
                String sValue = m_channel.Description;

                char[] chars = sValue.ToCharArray();
                int idxdigit = 0;
                bool digitFound = false;
                for (idxdigit = 0; idxdigit < chars.Length; idxdigit++)
                {
                    char c = chars[idxdigit];
                    if (Char.IsDigit(c))
                    {
                        digitFound = true;
                        break;
                    }
                }
                if (digitFound)
                {
                    sValue = sValue.Substring(idxdigit);
                }
                return sValue;

            }

        }

        /// <summary>
        /// Orders rows for DoLoadGrid by external index, IOM destination and list position, looking
        /// up each object's mapped scanning channel.
        /// </summary>
        protected class RowComparer : IComparer<BaseHwObj>
        {
            private List<BaseHwObj> m_list;
            private ChannelsDeployer m_chDeployer;

            public RowComparer(List<BaseHwObj> list, ChannelsDeployer chDeployer)
            {
                m_list = list;
                m_chDeployer = chDeployer;
            }

            public int Compare(BaseHwObj x, BaseHwObj y)
            {
                int result = 0;
                // The same reference compares as 0 without any lookup.
                if (x != y)
                {
                    // Positions in the list given to the constructor, which in DoLoadGrid is the
                    // list being sorted.
                    int ix = m_list.IndexOf(x);
                    int iy = m_list.IndexOf(y);

                    int xChannelIndex = x.GetChannel(x.MappedChannelIndex);
                    int yChannelIndex = y.GetChannel(y.MappedChannelIndex);

                    JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IChannel> lretls = m_chDeployer.GetScanningChannels(x);
                    IChannel xChannelIndexMp = lretls.Find(delegate(IChannel ch) { return ch.ChannelNumber == xChannelIndex; });
                    lretls = m_chDeployer.GetScanningChannels(y);
                    IChannel yChannelIndexMp = lretls.Find(delegate(IChannel ch) { return ch.ChannelNumber == yChannelIndex; });

                    // Sign of the comparison between the two mapped channels' descriptions.
                    int model = xChannelIndexMp.Description.CompareTo(yChannelIndexMp.Description);

                    //Format: IOM index(5) + Connection value (4) + model (3) + order (3)
                    Int64 xOrder = (x.ExternalIndex * 10000) + ((int)x.IOMDestinationChannel * 1000) + (model * 10) + ix;
                    Int64 yOrder = (y.ExternalIndex * 10000) + ((int)y.IOMDestinationChannel * 1000) + iy;

                    // Each order number weights external index by 10000 and destination by 1000,
                    // so objects with ExternalIndex -1 (device) sort ahead of IOM 0 objects.
                    // Example for x: ExternalIndex 1, destination value 2, model 0, position 3
                    // gives 10000 + 2000 + 0 + 3 = 12003.
                    result = xOrder.CompareTo(yOrder);
                }

                return result;
            }
        }

    }
}
