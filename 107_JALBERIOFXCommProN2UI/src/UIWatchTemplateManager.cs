using System;
using System.Collections.Generic;
using System.Xml;
using System.Xml.Xsl;
using System.Xml.XPath;
using System.Text;
using System.IO;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;
using System.Resources;
using JALBERIO.Common.Types;
using JALBERIO.Common.UoM;
using JALBERIO.Common.Network.N2;
using JALBERIO.Utilities;
using JALBERIO.Common.Items;
using JALBERIO.CommPro;
using JALBERIO.CommPro.UI;
using JALBERIO.FXCommProN2.Client;
using JALBERIO.FXCommProN2.Server.Interfaces;
using DevComponents.DotNetBar;
using JALBERIO.UI.Controls;
using JALBERIO.UI.Editors;
using TabControl = DevComponents.DotNetBar.TabControl;

namespace JALBERIO.FXCommProN2.UI
{
    /// <summary>
    /// Manages the custom watch template: its devices, its points, persistence and export
    /// </summary>
    public class UIWatchTemplateManager: IUIWatchTemplateManager, IXPathNavigable
    {
        #region Fields

        #region PRIVATE
        
        private const string TEMPLATE_FILE_FILTER = "N2 template file(*.N2tem)|*.N2tem";
        private const string EXCEL_FILE_FILTER = "Excel file(*.xls)|*.xls";
        private const string XML_EL_WATCH_TEMPLATE = "WatchTemplate";
        private const string XML_EL_TEMPL_DEVICES = "TemplateDevices";
        private const string XML_EL_TEMPL_DEVICE = "TemplateDevice";
        private const string XML_EL_TEMPL_POINTS = "TemplatePoints";
        private const string XML_EL_TEMPL_POINT = "TemplatePoint";
        private const string XML_ATT_TEMPL_NAME = "Name";
        private const string XML_ATT_TEMPL_UoM = "UoM";
        private const string XML_ATT_TEMPL_DEV_ADDR = "Address";
        private const string XML_ATT_TEMPL_POINT_NAME = "Name";
        private const string XML_ATT_TEMPL_POINT_TYPE = "Type";

        private const int TAB_CUSTOM_TEMPLATE_INDX = 1;
        private const int DGV_CUSTOM_TEMPLATE_INDX = 0;

        private const int TEMPLATE_ROW_INDX = 0;

        private bool _canBeApplied;
        private bool _alreadySaved;
        private ResourceManager _rsm;
        private eMeasureSystem _measureSystem;
        private TabControl _tabWatchView;
        private DoubleBufferDataGridView _dgvDeviceView;

        private string KEY_VALUE_INVALID = "Invalid";
        private string KEY_VALUE_UNRELIABLE = "KEY_VALUE_UNRELIABLE";
      
        // Better to use a list because it is possible backup the template devices
        private List<string> _templateDevicesInfos = new List<string>();
        // Better to use an ordered dictionary because it is possible have points with the same name
        // The ordered dictionary is not serializable
        private List<TemplatePointInfo> _templatePointsInfos = new List<TemplatePointInfo>();
        
        #endregion

        #region PUBLIC

        public event UIOperationHandler PerformOperationEvent;

        #endregion

        #endregion

        #region Methods

        #region PROTECTED
        #region CONSTRUCTOR

        internal UIWatchTemplateManager(TabControl tabWatchView, ResourceManager rsm)
        {
            _rsm = rsm;
            _tabWatchView = tabWatchView;
            // The grid must be the first control on the second tab, or this cast fails at
            // construction.
            _dgvDeviceView = (DoubleBufferDataGridView)_tabWatchView.Tabs[TAB_CUSTOM_TEMPLATE_INDX].AttachedControl.Controls[DGV_CUSTOM_TEMPLATE_INDX];
        }
        #endregion

        #endregion

        #region PUBLIC
        #region INTERFACE    
        /// <summary>
        /// Return a flag (true o false) to know if it is the selected watch
        /// The watch is for example: Custom, Advanced, Energy
        /// </summary>
        public bool IsSelectedWatch
        {
            get { return _tabWatchView.SelectedTab == _tabWatchView.Tabs[TAB_CUSTOM_TEMPLATE_INDX]; }
        }

        /// <summary>
        /// Return a flag to know if exist a template
        /// </summary>
        public bool ExistTemplate
        {
            get { return (_templatePointsInfos.Count > 0); }
        }

        /// <summary>
        /// Return a flag to know if the template can be saved
        /// </summary>
        public bool TemplateCanBeSaved
        {
            get { return !_alreadySaved && _templatePointsInfos.Count > 0; }
        }

        /// <summary>
        /// Return a flag to know if the template can be applied
        /// </summary>
        public bool TemplateCanBeApplied
        {
            get { return _canBeApplied; }
        }

        /// <summary>
        /// Return a flag (true o false) to know wathever the single device is applied on the template
        /// </summary>
        /// <param name="devAddr">Device's addres</param>
        /// <returns></returns>
        public bool IsDeviceAppliedOnTemplate(string devAddr)
        {
            return (_templateDevicesInfos.Contains(devAddr));
        }

        /// <summary>
        /// Return a flag (true o false) to know if the template is modifiable
        /// </summary>
        public bool IsTemplateModifiable
        {
            get { return !(_alreadySaved); }
        }

        /// <summary>
        /// Serialize the watch template as a Stream
        /// </summary>
        /// <returns></returns>
        public Stream SerializeWatchTemplate()
        {
            XmlDocument docMain = null;
            XmlElement root = null;
            XmlElement devContainer = null;
            XmlAttribute attTemplName = null;
            XmlAttribute attTemplDevAddress = null;
            Stream stream = null;

            try
            {
                docMain = _saveWatchTemplatePoints();

                root = docMain.CreateElement(XML_EL_TEMPL_DEVICES);

                // Add every device of the template
                foreach (string devInfo in _templateDevicesInfos)
                {
                    devContainer = docMain.CreateElement(XML_EL_TEMPL_DEVICE);
                    attTemplDevAddress = docMain.CreateAttribute(XML_ATT_TEMPL_DEV_ADDR);
                    attTemplDevAddress.Value = devInfo;
                    devContainer.Attributes.Append(attTemplDevAddress);

                    root.AppendChild(devContainer);
                }

                docMain.DocumentElement.AppendChild(root);

                // To save the template name 
                attTemplName = docMain.CreateAttribute(XML_ATT_TEMPL_NAME);
                attTemplName.Value = _tabWatchView.Tabs[TAB_CUSTOM_TEMPLATE_INDX].Text;
                docMain.DocumentElement.Attributes.Append(attTemplName);

                // UTF-8 is what the reader assumes for a document without an encoding declaration.
                stream = new MemoryStream(Encoding.UTF8.GetBytes(docMain.OuterXml));
            }
            catch (Exception e)
            {
                // Any failure leaves the template marked as not applicable and is rethrown with
                // the message only, losing the original stack.
                _canBeApplied = false;
                throw new ApplicationException(e.Message);
            }

            return stream;
        }

        /// <summary>
        /// Deserialize the watch template
        /// </summary>
        /// <param name="stream">Source stream</param>
        /// <returns></returns>
        public void DeserializeWatchTemplate(Stream stream)
        {
            XmlDocument docMain = null;
            XmlElement devSubNodes = null;

            try
            {
                // Clearing first resets both flags and the tab text, so the flags and name set
                // below come only from the stream.
                ClearWatchTemplate();

                docMain = new XmlDocument();
                // With no resolver, external entities and DTDs referenced by the stream are not
                // fetched.
                docMain.XmlResolver = null;
                docMain.Load(stream);

                _canBeApplied = true;
                _alreadySaved = true;

                // The two device columns must exist before the point columns, because point column
                // indexes start at 2.
                _createDeviceTemplateColumns();

                if (docMain.DocumentElement.Attributes[XML_ATT_TEMPL_NAME] != null)
                {
                    _tabWatchView.Tabs[TAB_CUSTOM_TEMPLATE_INDX].Text = docMain.DocumentElement.Attributes[XML_ATT_TEMPL_NAME].Value;
                }

                // Load the measure system attached to the template, and set this measure system at PanelEditor
                _loadSavedUoM(docMain.DocumentElement);

                // Devices are only restored into the address list; no grid rows are created here,
                // so they appear only once the template is applied to them.
                devSubNodes = (XmlElement)docMain.DocumentElement.SelectSingleNode(XML_EL_TEMPL_DEVICES);

                foreach (XmlNode subNode in devSubNodes.ChildNodes)
                {
                    _templateDevicesInfos.Add(subNode.Attributes[XML_ATT_TEMPL_DEV_ADDR].Value);
                }

                _loadWatchTemplatePoints(docMain.DocumentElement.SelectSingleNode(XML_EL_TEMPL_POINTS).ChildNodes);
            }
            catch (Exception e)
            {
                _canBeApplied = false;
                throw new ApplicationException(e.Message);
            }
        }
        
        /// <summary>
        /// Refresh device info
        /// </summary>
        /// <param name="devAddr"></param>
        public void RefreshDeviceInfo(string devAddr)
        {
            foreach (DeviceWatchTemplateDataRow row in _dgvDeviceView.Rows)
            {
                if (row.Device.N2Address == devAddr)
                {
                    row.UpdateDeviceInfo();
                }
            }
        }

        #endregion

        #region EXTERNAL

        /// <summary>
        /// Create a navigator for report conversion
        /// </summary>
        /// <returns>A XPath navigator</returns>
        public XPathNavigator CreateNavigator()
        {
            XmlDocument xmlDoc = null;
            XmlElement deviceNode = null;
            XmlElement pointsNode = null;
            XmlElement attrNode = null;
            XPathNavigator nav = null;

            xmlDoc = new XmlDocument();
            xmlDoc.AppendChild(xmlDoc.CreateElement("Data"));

            foreach (DeviceWatchTemplateDataRow row in _dgvDeviceView.Rows)
            {
                deviceNode = xmlDoc.CreateElement("Device");
                xmlDoc.DocumentElement.AppendChild(deviceNode);

                attrNode = xmlDoc.CreateElement("Name");
                attrNode.InnerText = row.Device.Name;
                deviceNode.AppendChild(attrNode);

                attrNode = xmlDoc.CreateElement(XML_ATT_TEMPL_DEV_ADDR);
                attrNode.InnerText = row.Device.N2Address;
                deviceNode.AppendChild(attrNode);

                foreach (DataGridViewCell cell in row.Cells)
                {
                    if (cell is WatchedPointDataCell)
                    {
                        pointsNode = xmlDoc.CreateElement("Point");

                        attrNode = xmlDoc.CreateElement("Name");
                        attrNode.InnerText = cell.OwningColumn.HeaderText;
                        pointsNode.AppendChild(attrNode);

                        attrNode = xmlDoc.CreateElement("Value");
                        string pointValue = string.Empty;

                        if ((cell as WatchedPointDataCell).Point != null)
                        {
                            IValue value = (cell as WatchedPointDataCell).Point.Value;

                            if (value is IEnumValue)
                            {
                                // Enum values are exported as their serialized state, not through
                                // the unreliable check below.
                                attrNode.InnerText = (value as IEnumValue).ToState().Serialize(',', true);
                            }
                            else
                            {
                                if (value is INumericValue)
                                {
                                    (value as INumericValue).System = _measureSystem;

                                    // && binds tighter than ||: an unreliable point always shows
                                    // the unreliable text, and an "Invalid" value does so only
                                    // when its type has an invalid state.
                                    if (!(cell as WatchedPointDataCell).Point.IsReliable ||
                                        (cell as WatchedPointDataCell).Point.Value.ToString() == KEY_VALUE_INVALID &&
                                        (cell as WatchedPointDataCell).Point.Item.Type.HasInvalid)
                                    {
                                        pointValue = Utils.GetTextFromKey(_rsm, KEY_VALUE_UNRELIABLE);
                                    }
                                    else
                                    {
                                        pointValue = value.ToString();
                                    }
                                }
                                else
                                {
                                    pointValue = value.ToString();
                                }

                                attrNode.InnerText = pointValue;
                            }
                        }
                        else
                        {
                            attrNode.InnerText = "---";
                        }
                        
                        pointsNode.AppendChild(attrNode);
                        deviceNode.AppendChild(pointsNode);
                    }
                }
            }

            nav = xmlDoc.CreateNavigator();

            return nav;
        }

        #endregion

        #region INTERNAL
        #region REQUEST_HANDLING
        /// <summary>
        /// Create at run-time the template structure and add the device and the relative points
        /// </summary>
        internal void DefineWatchTemplate(IFxDevice device)
        {
            DeviceWatchTemplateDataRow newRow = null;

            _canBeApplied = false;
            _alreadySaved = false;

            // The custom tab is selected and shown before clearing so the new template is visible
            // at once.
            _tabWatchView.SelectedTabIndex = TAB_CUSTOM_TEMPLATE_INDX;
            _tabWatchView.SelectedTab.Visible = true;
            _tabWatchView.Tabs[TAB_CUSTOM_TEMPLATE_INDX].Text = Utils.GetTextFromKey(_rsm, "KEY_TABS_NAME_CUSTOM_TEMPLATE");

            ClearWatchTemplate();

            // The defining device is recorded first; its row becomes row 0, the row all later
            // point edits use.
            _templateDevicesInfos.Add(device.N2Address);

            _createDeviceTemplateColumns();
            newRow = new DeviceWatchTemplateDataRow(device, _measureSystem, _rsm);
            _dgvDeviceView.Rows.Add(newRow);

            // to set the focus on the grid...
            _dgvDeviceView.Select();
        }

        /// <summary>
        /// Apply a saved watch template for the specific device
        /// </summary>
        /// <param name="device">Actual device</param>
        internal void ApplyWatchTemplate(IFxDevice device)
        {
            bool pointFounded = false;
            int columnIndx = 0;
            DeviceWatchTemplateDataRow newRow = null;
            // the list is used for polling operation
            List<ICommProN2Point> pPoints = new List<ICommProN2Point>();

            if (!_templateDevicesInfos.Contains(device.N2Address))
            {
                _templateDevicesInfos.Add(device.N2Address);
            }

            newRow = new DeviceWatchTemplateDataRow(device, _measureSystem, _rsm);
            _dgvDeviceView.Rows.Add(newRow);

            // to skip the device columns
            columnIndx++;

            foreach (TemplatePointInfo templPointInfo in _templatePointsInfos)
            {
                // move to the column of this template point
                columnIndx++;

                pointFounded = false;

                // Points are matched by LongName only; the first match across regions wins and the
                // stored type is not compared.
                foreach (ICommProN2Region region in device.N2Profile.Regions)
                {
                    foreach (ICommProN2Point point in region.N2Points)
                    {
                        // the device point matching the template point...
                        if (point.LongName == templPointInfo.Key)
                        {
                            pPoints.Add(point);

                            _addPointToUI(columnIndx, newRow.Index, point);

                            pointFounded = true;

                            break;
                        }
                    }

                    if (pointFounded)
                    {
                        break;
                    }
                }

                if (!pointFounded)
                {
                    // not applicable...
                    newRow.AddWatchToRow(columnIndx);
                }
            }

            // Polling is only requested when at least one point matched; a device with no matching
            // points gets a row but no polling.
            if (PerformOperationEvent != null && pPoints.Count > 0)
            {
                // To apply the template requires the point list!!!
                // Here start the POLLING operation associated on this device
                PerformOperationEvent(this, new UIPointOperationEventArgs(pPoints, eUIOperationType.PollingTemplatePoint));
            }
        }

        /// <summary>
        /// Remove a watch template for the specific device
        /// </summary>
        /// <param name="device">Actual device</param>
        internal void RemoveWatchTemplate(IFxDevice device)
        {
            _templateDevicesInfos.Remove(device.N2Address);
            _removeUIWatchTemplate(device);
        }

        /// <summary>
        /// Load the watch template according to user specifications
        /// </summary>
        internal void LoadWatchTemplate()
        {
            XmlDocument docMain = null;

            try
            {
                FileDialog fd = _getFileDialog(eFileDialogType.Open, TEMPLATE_FILE_FILTER);

                if (fd.ShowDialog() == DialogResult.OK)
                {
                    // Listeners are told to clear the current template devices before the file is
                    // read; if loading then fails, those devices are already cleared while
                    // _canBeApplied is false.
                    if (PerformOperationEvent != null && _templateDevicesInfos.Count > 0)
                    {
                        PerformOperationEvent(this, new UIDeviceOperationEventArgs(GetDevicesList(_dgvDeviceView.Rows), eUIOperationType.ClearWatchTemplate));
                    }

                    docMain = new XmlDocument();
                    docMain.XmlResolver = null;
                    docMain.Load(fd.FileName);

                    // Load the measure system attached to the template, and set this measure system at PanelEditor
                    _loadSavedUoM(docMain.DocumentElement);

                    ClearWatchTemplate();
                    
                    _createDeviceTemplateColumns();

                    _canBeApplied = true;

                    _alreadySaved = true;

                    _tabWatchView.Tabs[TAB_CUSTOM_TEMPLATE_INDX].Text = Path.GetFileNameWithoutExtension(fd.FileName);

                    // Unlike DeserializeWatchTemplate, the file's TemplateDevices section is
                    // ignored here and the tab takes the file name instead of the stored Name.
                    _loadWatchTemplatePoints(docMain.DocumentElement.SelectSingleNode(XML_EL_TEMPL_POINTS).ChildNodes);
                }
            }
            catch (Exception e)
            {
                _canBeApplied = false;
                MessageBox.Show(e.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Save the watch template according to user specifications
        /// </summary>
        internal void SaveWatchTemplate()
        {
            XmlDocument docMain = null;

            try
            {
                FileDialog fd = _getFileDialog(eFileDialogType.Save, TEMPLATE_FILE_FILTER);

                if (fd.ShowDialog() == DialogResult.OK)
                {
                    // Only the measure system and points are written to file; device addresses are
                    // written only by SerializeWatchTemplate.
                    docMain = _saveWatchTemplatePoints();
                    docMain.Save(fd.FileName);

                    _canBeApplied = true;

                    // Once saved, the template is locked: AddPointToTemplate throws until
                    // ClearWatchTemplate or DefineWatchTemplate resets it.
                    _alreadySaved = true;

                    _tabWatchView.Tabs[TAB_CUSTOM_TEMPLATE_INDX].Text = Path.GetFileNameWithoutExtension(fd.FileName);
                }
            }
            catch (Exception e)
            {
                _canBeApplied = false;
                MessageBox.Show(e.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Export the actual acquired data according to user specifications
        /// </summary>
        internal void ExportWatchData()
        {
            XslCompiledTransform xslt = null;

            try
            {
                FileDialog fd = _getFileDialog(eFileDialogType.Save, EXCEL_FILE_FILTER);

                if (fd.ShowDialog() == DialogResult.OK)
                {
                    // this assembly should be in any path...
                    Assembly assmb = Assembly.GetExecutingAssembly();
                    // get the needed stylesheet...
                    Stream styleSheetStream = assmb.GetManifestResourceStream("JALBERIO.FXCommProN2.UI.Watch.WatchTemplateStyleSheet.xslt");
                    // get a reader...
                    XmlReader reader = XmlReader.Create(styleSheetStream);
                    // create the transformer...
                    xslt = new XslCompiledTransform();
                    // transform...
                    xslt.Load(reader);
                    
                    // here the output...
                    TextWriter writer = new StreamWriter(fd.FileName, false, Encoding.Unicode);
                    // actual transformation...
                    xslt.Transform(this, null, writer);
                    // done...
                    writer.Close();
                }
            }
            catch (Exception e)
            {
                MessageBox.Show(e.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Clear the watch template
        /// </summary>
        internal void ClearWatchTemplate()
        {
            _templateDevicesInfos.Clear();
            _templatePointsInfos.Clear();
            _tabWatchView.Tabs[TAB_CUSTOM_TEMPLATE_INDX].Text = Utils.GetTextFromKey(_rsm, "KEY_TABS_NAME_CUSTOM_TEMPLATE");

            // Rows are copied first because _removeUIWatchTemplate removes rows from the
            // collection, which cannot change while it is being enumerated.
            List<DeviceWatchTemplateDataRow> rows = new List<DeviceWatchTemplateDataRow>();
            foreach (DeviceWatchTemplateDataRow row in _dgvDeviceView.Rows)
            {
                rows.Add(row);
            }

            foreach (DeviceWatchTemplateDataRow row in rows)
            {
                _removeUIWatchTemplate(row.Device);
            }

            // Columns go last, after every row has released its watched cells.
            _dgvDeviceView.Columns.Clear();

            _canBeApplied = false;

            _alreadySaved = false;
        }

        /// <summary>
        /// Add a point in the template
        /// </summary>
        /// <param name="point">A point to add</param>
        internal void AddPointToTemplate(ICommProN2Point point)
        {
            bool pointFound = false;

            // template point cannot be updated
            if (_alreadySaved)
            {
                throw new ApplicationException("Is no more possible add points to template.");
            }

            // Check if the point already exist
            pointFound = _existPoint(point);

            // Add point only if it is not already present
            if (!pointFound)
            {
                TemplatePointInfo templPointInfo;

                // allow the UI to be updated...
                Application.DoEvents();

                templPointInfo.Key = point.LongName;
                templPointInfo.Type = point.Type.NumericID;
                
                _templatePointsInfos.Add(templPointInfo);

                // Header is the LongName plus a unit label, e.g. "ZN-T (°C)" for a numeric point;
                // non-numeric points get a trailing space only.
                string colName = point.LongName;
                colName += " " + _getUoMLabel(point);

                // The new column index returned by _createTemplateColumn places the point on row
                // 0, the defining device's row.
                _addPointToUI(_createTemplateColumn(colName, DataGridViewColumnSortMode.NotSortable, SortOrder.None), TEMPLATE_ROW_INDX, point);
            }
        }

        /// <summary>
        /// Remove a point from the template
        /// </summary>
        /// <param name="point">A point to remove</param>
        internal void RemovePointToTemplate(ICommProN2Point point)
        {
            bool pointFound = false;
            TemplatePointInfo templPointInfo;
            templPointInfo.Key = "";
            templPointInfo.Type = 0;

            // Check if the point exist and return the key/type to remove it
            pointFound = _existPoint(point, ref templPointInfo);

            // Remove the point...
            if (pointFound)
            {
                // The struct is removed by value equality of Key and Type, i.e. the first entry
                // with that name.
                _templatePointsInfos.Remove(templPointInfo);

                // Only row 0 is searched, so the cell is matched only on the defining device's row
                // by point reference.
                DeviceWatchTemplateDataRow newRow = (DeviceWatchTemplateDataRow)_dgvDeviceView.Rows[0];

                foreach (DataGridViewCell cell in newRow.Cells)
                {
                    WatchedPointDataCell wpCell = cell as WatchedPointDataCell;

                    if (wpCell != null && wpCell.Point == point)
                    {
                        newRow.RemoveWatchToRow(cell.ColumnIndex);
                        _dgvDeviceView.Columns.Remove(cell.OwningColumn);

                        break;
                    }
                }
            }

            UpdateColumnsWidth();
        }

        /// <summary>
        /// Set a new measure system
        /// </summary>
        /// <param name="ms">The new measure system</param>
        internal void SetUoM(eMeasureSystem ms)
        {
            _measureSystem = ms;

            if (ExistTemplate && _dgvDeviceView.Rows.Count > 0)
            {
                foreach (DataGridViewRow row in _dgvDeviceView.Rows)
                {
                    (row as DeviceWatchTemplateDataRow).UpdateUoM(ms);
                }

                // header columns update
                WatchedPointDataCell newCell = null;

                foreach (DataGridViewColumn col in _dgvDeviceView.Columns)
                {
                    // Headers are rebuilt from row 0's points; columns without a point cell there
                    // keep their text.
                    newCell = _dgvDeviceView.Rows[TEMPLATE_ROW_INDX].Cells[col.Index] as WatchedPointDataCell;

                    if (newCell != null)
                    {
                        string colName = newCell.Point.LongName;
                        colName += " " + _getUoMLabel(newCell.Point);

                        col.HeaderText = colName;
                    }
                }
            }
        }

        internal void UpdateColumnsWidth()
        {
            _setColumnsWidth(-1);
        }

        #endregion

        #region INFORMATION
        /// <summary>
        /// Return the device list (WatchTemplate Editor)
        /// </summary>
        /// <param name="rows"></param>
        internal List<IN2Device> GetDevicesList(DataGridViewRowCollection rows)
        {
            List<IN2Device> devList = new List<IN2Device>();

            for (int rowIndx = 0; rowIndx < rows.Count; rowIndx++)
            {
                devList.Add((rows[rowIndx] as DeviceWatchTemplateDataRow).Device);
            }

            return devList;
        }
        #endregion

        #endregion
        #endregion
        #endregion

        #region Subclasses

        #region PRIVATE

        #region CONSTs

        private enum eFileDialogType
        {
            Open,
            Save
        }

        private enum eCustomTemplateColumnHeader
        {
            KEY_COLUMN_DEVICE_NAME,
            KEY_COLUMN_DEVADDRESS
        }

        #endregion

        #region UTILITIES

        private FileDialog _getFileDialog(eFileDialogType dialogType, string filter)
        {
            string title = "Watch template file";
            FileDialog fd = null;

            switch (dialogType)
            {
                case eFileDialogType.Open:
                    fd = new OpenFileDialog();
                    break;
                case eFileDialogType.Save:
                    fd = new SaveFileDialog();
                    break;
                default:
                    throw new ApplicationException("");
            }

            fd.Title = title;
            fd.Filter = filter;
            fd.RestoreDirectory = true;

            return fd;
        }

        /// <summary>
        /// Load the UoM saved previously and update the eMeasureSystem of UIPanelEditor
        /// </summary>
        /// <param name="root">Xml document root element</param>
        private void _loadSavedUoM(XmlElement root)
        {
            eMeasureSystem ms;

            // The stored value is used as a position in the enum's value list, not cast directly,
            // so it matches the int written by _saveWatchTemplatePoints only while the enum values
            // run 0, 1, 2 in order. An out-of-range value throws, which callers turn into a load
            // failure.
            int uomVal = Convert.ToInt32(root.Attributes[XML_ATT_TEMPL_UoM].Value);

            ms = (eMeasureSystem)Enum.GetValues(typeof(eMeasureSystem)).GetValue(uomVal);

            if (ms != _measureSystem)
            {
                _measureSystem = ms;
            }
        }

        /// <summary>
        /// Create custom template columns
        /// </summary>
        private void _createDeviceTemplateColumns()
        {
            // Device name
            _createTemplateColumn(Utils.GetTextFromKey(_rsm, eCustomTemplateColumnHeader.KEY_COLUMN_DEVICE_NAME.ToString()), DataGridViewColumnSortMode.NotSortable, SortOrder.None);
            // Device address
            _createTemplateColumn(Utils.GetTextFromKey(_rsm, eCustomTemplateColumnHeader.KEY_COLUMN_DEVADDRESS.ToString()), DataGridViewColumnSortMode.Programmatic, SortOrder.Ascending);

            _setColumnsWidth(200);
        }

        /// <summary>
        /// Load the template points
        /// </summary>
        /// <param name="nodeList">The points XML-nodeList</param>
        private void _loadWatchTemplatePoints(XmlNodeList nodeList)
        {
            string colName;
            IType genType;
            TemplatePointInfo templPointInfo;

            foreach (XmlElement node in nodeList)
            {
                colName = string.Empty;
                genType = null;

                templPointInfo.Key = node.Attributes[XML_ATT_TEMPL_POINT_NAME].Value;
                templPointInfo.Type = Convert.ToInt32(node.Attributes[XML_ATT_TEMPL_POINT_TYPE].Value);

                _templatePointsInfos.Add(templPointInfo);

                // build the type only when the template holds one
                if (templPointInfo.Type != 0)
                {
                    genType = TypeBuilder.GetInstance().Build(templPointInfo.Type.ToString());
                }

                colName = templPointInfo.Key;
                if (genType != null && genType is INumericType)
                {
                    // Units use the measure system already set by _loadSavedUoM, so that call must
                    // precede this one.
                    colName += " (" + (genType as INumericType).UnitsOfMeasures[_measureSystem].Unit.Label + ")";
                }

                _createTemplateColumn(colName, DataGridViewColumnSortMode.NotSortable, SortOrder.None);
            }
        }

        /// <summary>
        /// Save the template points
        /// </summary>
        /// <returns>An XML node representing the template points</returns>
        private XmlDocument _saveWatchTemplatePoints()
        {
            XmlDocument docMain = null;
            XmlElement root = null;
            XmlElement pointContainer = null;
            XmlAttribute attTemplName = null;
            XmlAttribute attTemplType = null;
            XmlAttribute attTemplUOM = null;

            docMain = new XmlDocument();
            docMain.AppendChild(docMain.CreateElement(XML_EL_WATCH_TEMPLATE));

            // THE MEASURE SYSTEM...
            attTemplUOM = docMain.CreateAttribute(XML_ATT_TEMPL_UoM);
            // Stored as the enum's int value; _loadSavedUoM reads it back as an index into the
            // enum values.
            attTemplUOM.Value = ((int)_measureSystem).ToString();
            docMain.DocumentElement.Attributes.Append(attTemplUOM);

            root = docMain.CreateElement(XML_EL_TEMPL_POINTS);
            docMain.DocumentElement.AppendChild(root);

            // we could simply serialize this object but we want to mainteins the xml schema to guarantee the retro-compatibility with the previous version...
            foreach (TemplatePointInfo templPointInfo in _templatePointsInfos)
            {
                pointContainer = docMain.CreateElement(XML_EL_TEMPL_POINT);
                attTemplName = docMain.CreateAttribute(XML_ATT_TEMPL_POINT_NAME);
                attTemplName.Value = templPointInfo.Key;
                pointContainer.Attributes.Append(attTemplName);
                
                attTemplType = docMain.CreateAttribute(XML_ATT_TEMPL_POINT_TYPE);
                attTemplType.Value = templPointInfo.Type.ToString();
                pointContainer.Attributes.Append(attTemplType);

                root.AppendChild(pointContainer);
            }

            return docMain;
        }

        /// <summary>
        /// Create a template column...
        /// </summary>
        /// <param name="name">Name/header-text of the column</param>
        /// <param name="sortMode">The sort mode</param>
        /// <param name="sortOrder">The sort order</param>
        /// <returns></returns>
        private int _createTemplateColumn(string name, DataGridViewColumnSortMode sortMode, SortOrder sortOrder)
        {
            DataGridViewColumn templateColumn = null;
            int newIndex = 0;

            // add column...
            newIndex = _dgvDeviceView.Columns.Add(new DataGridViewColumn(new DataGridViewTextBoxCell()));
            _setColumnsWidth(140);
            // recover column...
            templateColumn = _dgvDeviceView.Columns[newIndex];
            // set column attributes...
            templateColumn.Name = name;
            templateColumn.HeaderText = name;
            // The first two columns, device name and address, stay frozen when scrolling
            // horizontally.
            templateColumn.Frozen = (newIndex < 2);
            templateColumn.HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter;
            templateColumn.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter;
            templateColumn.SortMode = sortMode;
            templateColumn.HeaderCell.SortGlyphDirection = sortOrder;
            
            return newIndex;
        }

        /// <summary>
        /// Remove the UI template...
        /// </summary>
        private void _removeUIWatchTemplate(IFxDevice device)
        {
            foreach (DeviceWatchTemplateDataRow row in _dgvDeviceView.Rows)
            {
                if (row.Device.N2Address == device.N2Address)
                {
                    foreach (DataGridViewCell cell in row.Cells)
                    {
                        WatchedPointDataCell wpCell = cell as WatchedPointDataCell;
                        
                        if (wpCell != null)
                        {
                            row.RemoveWatchToRow(cell.ColumnIndex);
                        }
                    }

                    _dgvDeviceView.Rows.Remove(row);
                    break;
                }
            }
        }

        /// <summary>
        /// Add a watch
        /// </summary>
        /// <param name="colIndx">Column index to add</param>
        /// <param name="rowIndx">Row index to add</param>
        /// <param name="point">The watch point</param>
        private void _addPointToUI(int colIndx, int rowIndx, ICommProN2Point point)
        {
            (_dgvDeviceView.Rows[rowIndx] as DeviceWatchTemplateDataRow).AddWatchToRow(colIndx, point);
        }

        /// <summary>
        /// Set &#160;<see cref="DataGridViewColumn"/> with the same width...
        /// </summary>
        /// <param name="minWidth"></param>
        private void _setColumnsWidth(int minWidth)
        {
            foreach (DataGridViewColumn col in _dgvDeviceView.Columns)
            {
                // Every column gets an equal share of the grid width less one pixel. Example: a
                // 900-pixel grid with 3 columns gives 299 each; the minimum width can still widen
                // them.
                col.Width = _dgvDeviceView.Width / _dgvDeviceView.Columns.Count - 1;

                // A value of -1 keeps each column's minimum width unchanged.
                if (minWidth > -1)
                {
                    col.MinimumWidth = minWidth;
                }
            }
        }

        /// <summary>
        /// Get the label with the UoM according on the base system (Metric or Imperial)
        /// </summary>
        /// <param name="point">A Point </param>
        /// <returns></returns>
        private string _getUoMLabel(ICommProN2Point point)
        {
            string uomLabel = string.Empty;

            if (point != null)
            {
                if (point.Type is INumericType)
                {
                    uomLabel = "(" + (point.Type as INumericType).UnitsOfMeasures[_measureSystem].Unit.Label + ")";
                }
            }
            else
            {
                // This branch runs only when point is null, so the cast yields null too.
                uomLabel = "(" + (point as IPRNPoint).UoMLabel + ")";
            }

            return uomLabel;
        }

        /// <summary>
        /// Check if the point is already present in the template
        /// </summary>
        /// <param name="point">Point to check</param>
        /// <returns></returns>
        private  bool _existPoint(ICommProN2Point point)
        {
            TemplatePointInfo templPointInfo;
            templPointInfo.Key = "";
            templPointInfo.Type = 0;

            return _existPoint(point, ref templPointInfo);
        }

        /// <summary>
        /// Check if the point is already present in the template and return the key/type of the template point/parameter
        /// </summary>
        /// <param name="point">Point to check</param>
        /// <param name="tpi">A struct containing the totally qualify name and the numeric ID of the point</param>
        /// <returns></returns>
        private  bool _existPoint(ICommProN2Point point, ref TemplatePointInfo tpi)
        {
            bool found = false;

            // Matching is by LongName only, so two points with the same name on different regions
            // count as one template point.
            foreach (TemplatePointInfo templPointInfo in _templatePointsInfos)
            {
                if (templPointInfo.Key == point.LongName)
                {
                    found = true;
                    tpi = templPointInfo;
                    break;
                }
            }

            return found;
        }
        #endregion

        struct TemplatePointInfo
        {
            internal string Key;
            internal int Type;
        }

        #endregion

        #endregion
    }
}
