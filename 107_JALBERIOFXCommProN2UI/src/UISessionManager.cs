/*
 * Saves and restores session files and manages the current network settings. Saving writes one XML
 * document rooted at Session: a Network element with the settings, the client's own session data,
 * then a UI element with the layout, the network view and an optional watch view. Loading runs in
 * two steps. LoadSession records the chosen path, raises CloseConnection and opens frmSession;
 * when the client's session manager later raises LoadExecuteEvent, the handler reopens that path,
 * applies the settings, announces them with a ChangeSettings operation, restores the UI state and
 * forwards the event.
 */
using System;
using System.Text;
using JALBERIO.FXCommProN2.Client;
using System.Windows.Forms;
using System.Resources;
using System.Xml;
using System.IO;
using System.Xml.XPath;
using JALBERIO.CommPro.UI.Layout;
using JALBERIO.FXCommProN2.Client.Session;
using JALBERIO.Common.UoM;
using System.Security.AccessControl;

namespace JALBERIO.FXCommProN2.UI
{
    public class UISessionManager
    {
        const string _NODE_UI = "UI";
        /// <summary>
        /// The Layout element is not written by this class; it comes from the raw layout XML
        /// inserted under UI by saveUIInfos, so this path works only if that XML has a Layout root.
        /// </summary>
        const string _NODE_PATH_LAYOUT = "/Session/UI/Layout";
        const string _NODE_PATH_NETWORK = "/Session/Network";
        const string _NODE_PATH_NETWORK_VIEW = "/Session/UI/NetworkView";
        /// <summary>
        /// WatchView is written only when a watch template exists; loadUIInfos then reads its
        /// WatchTemplate child, which comes from the serialized template.
        /// </summary>
        const string _NODE_PATH_WATCH_VIEW = "/Session/UI/WatchView";

        const string _SESSION_NETWORK_VIEW = "NetworkView";
        const string _SESSION_NETWORK_VIEW_MODE = "ViewMode";
        const string _SESSION_NETWORK_VIEW_IMG_SIZE = "ImgSize";

        const string _SESSION_WATCH_VIEW = "WatchView";
        const string _SESSION_WATCH_TEMPLATE = "WatchTemplate";
        const string _SESSION_WATCH_VIEW_SELECTED_TAB = "SelectedTab";

        const string _SESSION_NETWORK = "Network";
        const string _SESSION_NETWORK_AUTOSCAN_RANGE_FROM = "AutoScanRangeFrom";
        const string _SESSION_NETWORK_AUTOSCAN_RANGE_TO = "AutoScanRangeTo";
        const string _SESSION_NETWORK_DEVICE_POLL_RATE = "DevicePollRate";
        const string _SESSION_NETWORK_POINT_POLL_RATE = "PointPollRate";
        const string _SESSION_NETWORK_RETRIES = "Retries";
        const string _SESSION_NETWORK_TIMEOUT = "Timeout";
        const string _SESSION_NETWORK_UoM = "UnitOfMeasure";

        /// <summary>
        /// One Settings object shared by the whole manager; LoadSettings writes into it in place,
        /// whereas ChangeSettings and ResetCurrentSettings replace it.
        /// </summary>
        private Settings _currentSettings;

        private ResourceManager _rsm;
        private LayoutManager _layoutManager;
        private UINetworkManager _uiNetManager;
        private UIWatchManager _uiWatchManager;

        private bool _EnableTimeoutAndRetriesEdit;
        /// <summary>
        /// Set only by LoadSession and read by the LoadExecuteEvent handler, so a session load must
        /// start through LoadSession.
        /// </summary>
        string _filePath;

        private IN2Client _n2Client;

        public event UIOperationHandler PerformOperationEvent;

        public event EventHandler<SessMgrLoadExecuteEventArgs> LoadSessionExecuteEvent;

        internal UISessionManager(
                                ResourceManager rsm,
                                LayoutManager layoutManager,
                                UINetworkManager uiNetManager, 
                                UIWatchManager uiWatchManager, 
                                IN2Client n2Client)
        {
            _rsm = rsm;
            _layoutManager = layoutManager;
            _uiNetManager = uiNetManager;
            _uiWatchManager = uiWatchManager;
            _n2Client = n2Client;

            Session sess = new Session(_rsm);
            _EnableTimeoutAndRetriesEdit = true;
            _currentSettings = sess.Settings;

            // This subscription ties loading to the client: the file is parsed only when the
            // client's session manager raises LoadExecuteEvent.
            _n2Client.SessionManager.LoadExecuteEvent += new EventHandler<SessMgrLoadExecuteEventArgs>(SessionManager_LoadExecuteEvent);
        }



        private void SessionManager_LoadExecuteEvent(object sender, SessMgrLoadExecuteEventArgs e)
        {
            FileStream fStream = null;
            XPathDocument doc = null;

            try
            {
                fStream = new FileStream(_filePath, FileMode.Open);
                // DTD processing is refused and no external resources are resolved while reading.
                doc = new XPathDocument(XmlReader.Create(fStream, new XmlReaderSettings { DtdProcessing = DtdProcessing.Prohibit, XmlResolver = null }));

                // Settings are applied before the ChangeSettings operation is raised, so
                // subscribers receive the values from the file. The UI state follows, and the
                // caller's event args are forwarded unchanged last.
                this.LoadSettings(doc);

                if (PerformOperationEvent != null)
                {
                    UISettingsOperationEventArgs opArgs = new UISettingsOperationEventArgs(_currentSettings, eUIOperationType.ChangeSettings);
                    PerformOperationEvent(this, opArgs);
                }

                this.loadUIInfos(doc);

                if (LoadSessionExecuteEvent != null)
                {
                    LoadSessionExecuteEvent(this, e);
                }
            }
            finally { fStream.Close(); }
        }

        
        public void LoadSession()
        {
            OpenFileDialog fileDlg = new OpenFileDialog();

            fileDlg.CheckFileExists = true;
            fileDlg.CheckPathExists = true;
            fileDlg.DefaultExt = "n2ses";
            fileDlg.Filter = "n2ses file(*.n2ses)|*.n2ses";
            fileDlg.Title = "Select save session file";
            fileDlg.ShowHelp = false;
            fileDlg.Multiselect = false;


            if (fileDlg.ShowDialog() == DialogResult.OK)
            {
                _filePath = fileDlg.FileName;
                // Existing connections are closed through CloseConnection before frmSession opens
                // with the chosen file.
                if (PerformOperationEvent != null)
                {
                    PerformOperationEvent(this, new UIOperationEventArgs(eUIOperationType.CloseConnection));
                }
                using (frmSession frm = new frmSession(_n2Client, fileDlg.FileName, _rsm))
                {
                    frm.ShowDialog();
                }
            }
        }



        public void SaveSession()
        {
            SaveFileDialog fileDlg = new SaveFileDialog();
            fileDlg.CheckPathExists = true;
            fileDlg.DefaultExt = "n2ses";
            fileDlg.Filter = "n2ses file(*.n2ses)|*.n2ses";
            fileDlg.ShowHelp = false;
            fileDlg.Title = "Save session file";

            if (fileDlg.ShowDialog() == DialogResult.OK)
            {
                // FileMode.Create truncates an existing file of the same name.
                FileStream fStream = new FileStream(fileDlg.FileName, FileMode.Create);
                XmlTextWriter xmlWriter = new XmlTextWriter(fStream, null);

                xmlWriter.Formatting = Formatting.Indented;
                xmlWriter.WriteStartDocument();
                xmlWriter.WriteStartElement("Session");
                xmlWriter.WriteAttributeString("Version", "1.0");

                try
                {
                    // SetWatchesVisualization runs before the client's Save, so the watch list is
                    // updated first; the Network element precedes the client's data and the UI
                    // element follows it.
                    saveSettings(xmlWriter);
                    _uiWatchManager.SetWatchesVisualization(_n2Client.WatchList);
                    _n2Client.SessionManager.Save(xmlWriter);
                    saveUIInfos(xmlWriter);

                    xmlWriter.WriteEndElement();
                    xmlWriter.WriteEndDocument();
                    // Closing the writer ends the document, and the finally closes the file stream
                    // even if a step throws.
                    xmlWriter.Close();
                }
                finally { fStream.Close(); }
            }
        }

        public void ChangeSettings()
        {
            // The dialog edits a clone, so cancelling or leaving values unchanged keeps the
            // current object. In protected mode Clone also resets the current timeout and retries
            // from their caches.
            Settings tmpSettImpl = (Settings)_currentSettings.Clone();
            FrmSettings frm = new FrmSettings(_rsm, tmpSettImpl, _EnableTimeoutAndRetriesEdit);

            if (frm.ShowDialog() == DialogResult.OK)
            {
                // Equals compares only the seven option values, so a result differing just in
                // ProtectedMode is treated as unchanged and raises no event. PerformOperationEvent
                // is raised without a null check, so a subscriber must be attached.
                if (!tmpSettImpl.Equals(_currentSettings))
                {
                    _currentSettings = tmpSettImpl;

                    UISettingsOperationEventArgs opArgs = new UISettingsOperationEventArgs(_currentSettings, eUIOperationType.ChangeSettings);
                    PerformOperationEvent(this, opArgs);
                }
            }
        }

        /// <summary>
        /// Replaces the current settings with defaults without raising any event.
        /// </summary>
        public void ResetCurrentSettings()
        {
            Session sess = new Session(_rsm);
            _currentSettings = sess.Settings;
        }

        /// <summary>
        /// Going through the setters also refreshes the cached copies, so a later Clone in
        /// protected mode keeps these values.
        /// </summary>
        public void ChangeTimeoutAndRetries(NetworkTimeout TimeOut, Int32 Retries)
        {
            _currentSettings.Timeout = TimeOut;
            _currentSettings.Retries = Retries;
        }

        /// <summary>
        /// Announces the current settings as a ChangeSettings operation; a subscriber to
        /// PerformOperationEvent is required.
        /// </summary>
        public void InitStartupValues()
        {
            UISettingsOperationEventArgs opArgs = new UISettingsOperationEventArgs(_currentSettings, eUIOperationType.ChangeSettings);
            PerformOperationEvent(this, opArgs);
        }

        public bool ProtectedMode4Settings
        {
            set
            {
                _currentSettings.ProtectedMode = value;
            }
        }

        public int AutoScanRangeFrom
        {
            get { return _currentSettings.AutoScanRangeFrom; }
        }
        public int AutoScanRangeTo
        {
            get { return _currentSettings.AutoScanRangeTo; }
        }

        public int DevicePollingRate
        {
            get { return _currentSettings.DevicePollRate; }
        }
        public int PointPollingRate
        {
            get { return _currentSettings.PointPollRate; }
        }

        public NetworkTimeout Timeout
        {
            get { return _currentSettings.Timeout; }
        }
        public int Retries
        {
            get { return _currentSettings.Retries; }
        }
        #region session file
        /// <summary>
        /// Writes each option as an attribute of the Network element; enums are written by name,
        /// which LoadSettings matches back against enum names.
        /// </summary>
        private void saveSettings(XmlTextWriter x)
        {
            x.WriteStartElement(_SESSION_NETWORK);

            x.WriteAttributeString(_SESSION_NETWORK_AUTOSCAN_RANGE_FROM,
                                    Convert.ToString(_currentSettings.AutoScanRangeFrom));

            x.WriteAttributeString(_SESSION_NETWORK_AUTOSCAN_RANGE_TO,
                                    Convert.ToString(_currentSettings.AutoScanRangeTo));

            x.WriteAttributeString(_SESSION_NETWORK_DEVICE_POLL_RATE,
                                    Convert.ToString(_currentSettings.DevicePollRate));

            x.WriteAttributeString(_SESSION_NETWORK_POINT_POLL_RATE,
                                    Convert.ToString(_currentSettings.PointPollRate));

            x.WriteAttributeString(_SESSION_NETWORK_RETRIES,
                                   Convert.ToString(_currentSettings.Retries));

            x.WriteAttributeString(_SESSION_NETWORK_TIMEOUT,
                                   Convert.ToString(_currentSettings.Timeout));

            x.WriteAttributeString(_SESSION_NETWORK_UoM,
                                   Convert.ToString(_currentSettings.UnitOfMeasure));

            x.WriteEndElement();
        }

        private void saveUIInfos(XmlWriter xmlWriter)
        {
            xmlWriter.WriteStartElement(_NODE_UI);

            // Layout bytes are decoded with Encoding.Default and the watch template with UTF-8.
            // loadUIInfos re-encodes each with the same encoding, so the two sides must change
            // together.
            Stream stream = _layoutManager.SaveLayout();

            Byte[] bytesArr = new Byte[stream.Length];
            stream.Read(bytesArr, 0, bytesArr.Length);

            // WriteRaw inserts the text unescaped, so the layout stream must hold a well-formed
            // XML fragment.
            xmlWriter.WriteRaw(Encoding.Default.GetString(bytesArr));

            xmlWriter.WriteStartElement(_SESSION_NETWORK_VIEW);
            xmlWriter.WriteAttributeString(_SESSION_NETWORK_VIEW_MODE, Convert.ToString(_uiNetManager.ViewMode));
            xmlWriter.WriteAttributeString(_SESSION_NETWORK_VIEW_IMG_SIZE, Convert.ToString(_uiNetManager.ImageSize));

            xmlWriter.WriteEndElement();

            if (_uiWatchManager.UIWatchTemplateMngr.ExistTemplate)
            {
                xmlWriter.WriteStartElement(_SESSION_WATCH_VIEW);
                // The selected tab is stored as its integer value, which loadUIInfos passes back
                // to SelectTab.
                xmlWriter.WriteAttributeString(_SESSION_WATCH_VIEW_SELECTED_TAB, Convert.ToString((int)_uiWatchManager.SelectedTab));

                stream.Flush();
                stream = _uiWatchManager.UIWatchTemplateMngr.SerializeWatchTemplate();
                bytesArr = new Byte[stream.Length];
                stream.Read(bytesArr, 0, bytesArr.Length);

                xmlWriter.WriteRaw(Encoding.UTF8.GetString(bytesArr));

                xmlWriter.WriteEndElement();
            }

            xmlWriter.WriteEndElement();
        }

        private void LoadSettings(XPathDocument doc)
        {
            String sTimeout = string.Empty;
            String sUoM = string.Empty;

            XPathNavigator nav;
            XPathNodeIterator iter;

            nav = doc.CreateNavigator();

            iter = nav.Select(_NODE_PATH_NETWORK);
            // MoveNext is assumed to succeed, so the file must contain /Session/Network. A missing
            // numeric attribute reads as an empty string, and Convert.ToInt32 then throws
            // FormatException.
            iter.MoveNext();

            _currentSettings.AutoScanRangeFrom = Convert.ToInt32(iter.Current.GetAttribute(_SESSION_NETWORK_AUTOSCAN_RANGE_FROM, ""));
            _currentSettings.AutoScanRangeTo = Convert.ToInt32(iter.Current.GetAttribute(_SESSION_NETWORK_AUTOSCAN_RANGE_TO, ""));

            _currentSettings.DevicePollRate = Convert.ToInt32(iter.Current.GetAttribute(_SESSION_NETWORK_DEVICE_POLL_RATE, ""));
            _currentSettings.PointPollRate = Convert.ToInt32(iter.Current.GetAttribute(_SESSION_NETWORK_POINT_POLL_RATE, ""));
            // Retries and Timeout go through their setters, which also update the cached copies
            // used in protected mode.
            _currentSettings.Retries = Convert.ToInt32(iter.Current.GetAttribute(_SESSION_NETWORK_RETRIES, ""));

            sTimeout = iter.Current.GetAttribute(_SESSION_NETWORK_TIMEOUT, "");
            // Tries underlying values from 0 up to the number of names and compares each value's
            // name with the stored text. A name whose value falls outside that range is never
            // matched, and with no match the previous timeout stays.
            for (int i = 0; i <= Enum.GetNames(typeof(NetworkTimeout)).Length; i++)
            {
                if (((NetworkTimeout)i).ToString().Equals(sTimeout))
                {
                    _currentSettings.Timeout = (NetworkTimeout)i;
                    break;
                }
            }

            sUoM = iter.Current.GetAttribute(_SESSION_NETWORK_UoM, "");
            for (int i = 0; i <= Enum.GetNames(typeof(eMeasureSystem)).Length; i++)
            {
                if (((eMeasureSystem)i).ToString().Equals(sUoM))
                {
                    _currentSettings.UnitOfMeasure = (eMeasureSystem)i;
                    break;
                }
            }
        }

        private void loadUIInfos(XPathDocument doc)
        {
            XPathNavigator nav;
            XPathNodeIterator iter;

            nav = doc.CreateNavigator();

            XPathNavigator layout = nav.SelectSingleNode(_NODE_PATH_LAYOUT);
            XmlReader reader = null;
            Stream layoutStream = null;
            reader = layout.ReadSubtree();
            reader.Read();
            // ReadSubtree plus Read positions on the Layout element, and ReadOuterXml returns its
            // full markup, re-encoded with Encoding.Default as in saveUIInfos.
            layoutStream = new MemoryStream(Encoding.Default.GetBytes(reader.ReadOuterXml()));
            reader.Close();

            _layoutManager.LoadLayout(layoutStream);

            iter = nav.Select(_NODE_PATH_NETWORK_VIEW);
            iter.MoveNext();

            String sViewMode = iter.Current.GetAttribute(_SESSION_NETWORK_VIEW_MODE, "");
            // Example: the stored text Details matches at i = 1, the value of View.Details, which
            // is then passed on.
            for (int i = 0; i <= Enum.GetNames(typeof(View)).Length; i++)
            {
                if (((View)i).ToString().Equals(sViewMode))
                {
                    _uiNetManager.SetViewModeDetails((View)i);
                    break;
                }
            }

            Int32 ImgSize = Convert.ToInt32(iter.Current.GetAttribute(_SESSION_NETWORK_VIEW_IMG_SIZE, ""));
            _uiNetManager.SetImageSize(ImgSize);

            iter = nav.Select(_NODE_PATH_WATCH_VIEW);
            iter.MoveNext();

            // Count is the number of WatchView nodes found; with none, the watch tab and template
            // are left as they are.
            if (iter.Count > 0)
            {
                _uiWatchManager.SelectTab(Convert.ToInt32(iter.Current.GetAttribute(_SESSION_WATCH_VIEW_SELECTED_TAB, "")));


                layoutStream = new MemoryStream(Encoding.UTF8.GetBytes(iter.Current.SelectSingleNode(_SESSION_WATCH_TEMPLATE).OuterXml));

                _uiWatchManager.UIWatchTemplateMngr.DeserializeWatchTemplate(layoutStream);    
            }
        }
        #endregion
    }
}
