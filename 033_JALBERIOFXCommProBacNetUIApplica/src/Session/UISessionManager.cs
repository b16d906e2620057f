/*
 * Manages session files and session settings for the BACnet UI. Loading parses a chosen file and
 * hands it to a modal frmSession form. Saving lets the engine write its part first, then appends
 * the layout and view state. A settings dialog edits the network, protocol and object settings. A
 * Session object built at construction holds the current settings, and after each successful
 * engine serialize event those settings are overwritten from the engine's live network and object
 * parameters. Load requires an initialized engine and rethrows any failure as
 * FxSerializeSessionException.
 */
using System;
using System.Text;
using JALBERIO.CommPro.UI.Layout;
using System.Windows.Forms;
using JALBERIO.FXCommProBacNet.UI.Application.Network;
using JALBERIO.FXCommProBacNet.UI.Application.ObjectDetails;
using JALBERIO.FXCommProBacNet.UI.Application.Profile;
using JALBERIO.FXCommProBacNet.UI.Application.Watch;
using JALBERIO.FXCommProBacNet.Engine;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using JALBERIO.FXCommProBacNet.Engine.Object;
using JALBERIO.FXCommProBacNet.Engine.Network;
using System.Xml;
using System.IO;
using JALBERIO.FXCommProBacNet.UI.Application.Session.Settings;
using JALBERIO.FXCommProBacNet.UI.Application.Forms;
using JALBERIO.Utilities.DesignByContract;

namespace JALBERIO.FXCommProBacNet.UI.Application.Session
{
    public class UISessionManager
    {
        #region constants
        /// <summary>
        /// XML element and attribute names for the UI part of a session file; ViewMode is reused as
        /// an attribute name by several views, each inside its own element.
        /// </summary>
        internal const string XML_EL_UI_TXT = "UI";
        private const string XML_EL_UI_NETWORK_VIEW_TXT = "NetworkView";
        private const string XML_EL_UI_PROFILE_VIEW_TXT = "ProfileView";
        private const string XML_EL_UI_DETAILS_VIEW_TXT = "DetailsView";
        internal const string XML_EL_UI_WATCH_VIEW_TXT = "WatchView";

        internal const string XML_ATT_PROF_VIEW_MODE_TXT = "ViewMode";
        internal const string XML_ATT_PROF_VIEW_SORT_MODE_TXT = "SortMode";

        internal const string XML_ATT_NET_VIEW_MODE_TXT = "ViewMode";
        internal const string XML_ATT_NET_VIEW_IMG_SIZE_TXT = "ImgSize";

        internal const string XML_ATT_WATCH_VIEW_MODE_TXT = "ViewMode";
        internal const string XML_EL_DEVICE_TEMPLATE_TXT = "DeviceTemplate";
        internal const string XML_EL_OBJECTS_TXT = "Objects";
        internal const string XML_EL_WATCHED_DEVICES_TXT = "WatchedDevices";
        internal const string XML_EL_DEVICE_TXT = "Device";
        internal const string XML_ATT_PHYSICAL_ADDRESS_TXT = "PhysicalAddress";
        internal const string XML_ATT_DEVICE_ID_TXT = "DeviceId";
        internal const string XML_ATT_DEVICE_NAME_TXT = "Name";
        internal const string XML_ATT_NETWORK_NUMBER_TXT = "NetworkNumber";
        internal const string XML_EL_WATCHED_OBJECTS_TXT = "WatchedObjects";
        internal const string XML_EL_OBJECT_TXT = "Object";
        internal const string XML_ATT_OBJECT_ID_TXT = "Id";
        internal const string XML_ATT_OBJECT_NAME_TXT = "Name";

        #endregion

        #region member variables
        private UINetworkManager _UInetMngr;
        private UIObjectDetailsManager _UIdetMngr;
        private UIProfileManager _UIprofMngr;
        private UIWatchManager _UIwatMngr;
        private BACnetResourcesManager _rsm;
        private LayoutManager _layoutManager;
        private IEngineManager _engineManager;
        /// <summary>
        /// Settings currently in effect; created in _initParameters and changed by ShowSettingsForm
        /// and _updateSettings.
        /// </summary>
        private Session _currentSession;
        private MainForm _owner;
        private frmSession _frmSession;
        #endregion

        #region consctructors
        /// <summary>
        /// The serialize event is subscribed here so the session settings are refreshed from the
        /// engine after every successful serialize; _initParameters runs last because it needs both
        /// _engineManager and _rsm to be set.
        /// </summary>
        public UISessionManager(UINetworkManager UInM, UIObjectDetailsManager UIdM, UIProfileManager UIpM, UIWatchManager UIwM, MainForm owner, LayoutManager lM, IEngineManager eM)
        {
            _UInetMngr = UInM;
            _UIdetMngr = UIdM;
            _UIprofMngr = UIpM;
            _UIwatMngr = UIwM;
            _owner = owner;
            _layoutManager = lM;
            _engineManager = eM;
            _engineManager.SerializeSessionEvent += new EventHandler<SerializeEventArgs>(this._serializeSessionEvent);
            _rsm = BACnetResourcesManager.Instance();
            _initParameters();

        }
        #endregion

        #region private methods
        /// <summary>
        /// Runs for each engine serialize notification; any status other than eSuccess leaves the
        /// session settings as they were.
        /// </summary>
        private void _serializeSessionEvent(Object sender, SerializeEventArgs e)
        {
            if (e.SerializeOperationStatus == SerializeOperationStatus.eSuccess)
            {
                _updateSettings();
            }
        }
        #endregion

        #region public methods
        #region Device Watch

        /// <summary>
        /// This and the device-watch members below forward unchanged to the UIWatchManager, so
        /// their results and rules are that manager's.
        /// </summary>
        public bool DeviceTemplateActive
        {
            get
            {
                return _UIwatMngr.DeviceTemplateActive;
            }
        }
        public bool DefiningDeviceTemplate
        {
            get
            {
                return _UIwatMngr.DefiningDeviceTemplate;
            }
        }

        public bool DefineDeviceWatchTemplate(IController controller)
        {
            return _UIwatMngr.DefineDeviceTemplate(controller);
        }

        public void RemoveDevice(IController controller)
        {
            _UIwatMngr.RemoveDevice(controller);
        }

        public bool IsUnderDeviceWatch(IController controller)
        {
            return _UIwatMngr.IsUnderDeviceWatch(controller);
        }

        public bool AddDeviceWatch(IController controller)
        {
            return _UIwatMngr.AddDeviceWatch(controller);
        }
        #endregion
        #endregion

        #region public methods
        /// <summary>
        /// Returns true when the user cancels as well as when a file is loaded; any exception,
        /// including a failed initialization check, is rethrown as FxSerializeSessionException
        /// carrying only the original message.
        /// </summary>
        public bool LoadSession()
        {
            bool success = true;
            XmlDocument doc = null;
            try
            {
                Check.Ensure(_engineManager.IsInizialize());

                FileDialog fileDialog = _getSessionFileDialog(eFileDialogType.Open);

                // Initialization is checked again after the user has picked a file; if it no
                // longer holds, nothing is loaded and nothing is logged.
                if (fileDialog.ShowDialog() == DialogResult.OK && _engineManager.IsInizialize())
                {
                    doc = new XmlDocument();
                    // With no resolver, external references in the file such as DTDs or external
                    // entities are not fetched while parsing.
                    doc.XmlResolver = null;
                    doc.Load(fileDialog.FileName);
                    // The form receives the parsed document together with every UI manager, the
                    // engine and the layout manager, and is shown modally with the main form as
                    // owner.
                    frmSession session = _frmSession = new frmSession(_UInetMngr,
                                                        _UIdetMngr,
                                                        _UIprofMngr,
                                                        _UIwatMngr,
                                                        _engineManager,
                                                        _layoutManager,
                                                        doc);
                    using (session)
                    {
                        _frmSession.Owner = _owner;
                        _frmSession.ShowDialog();
                        _frmSession.Dispose();
                    }

                    // The log entry is the localized text followed directly by the chosen file
                    // path.
                    _owner.AddMessageToLogger(_rsm.GetTextFromKey(eLocalization.KEY_SESSION_LOADED_LOGGER) + fileDialog.FileName);
                }
            }
            catch (Exception e)
            {
                success = false;
                throw new FxSerializeSessionException(e.Message);
            }
            return success;
        }

        /// <summary>
        /// Writes one indented XML file, with the engine's session data first and then the UI
        /// layout and views. Only FxSerializeSessionException is caught; the writer is closed
        /// before it is rethrown. A false result from the engine does not stop the UI part from
        /// being written.
        /// </summary>
        public bool SaveSession()
        {
            bool success = true;
            XmlWriterSettings settings = null;
            XmlWriter xmlWriter = null;
            try
            {
                FileDialog fileDialog = _getSessionFileDialog(eFileDialogType.Save);

                if (fileDialog.ShowDialog() == DialogResult.OK)
                {
                    settings = new XmlWriterSettings();
                    settings.Indent = true;
                    xmlWriter = XmlWriter.Create(fileDialog.FileName, settings);

                    success = _engineManager.SaveSession(xmlWriter);

                    _saveUIInfos(xmlWriter);

                    // Ends the innermost element still open once the UI part is written, before
                    // the file is closed.
                    xmlWriter.WriteEndElement();

                    xmlWriter.Close();

                    _owner.AddMessageToLogger(_rsm.GetTextFromKey(eLocalization.KEY_SESSION_SAVED_LOGGER) + fileDialog.FileName);
                }
            }
            catch (FxSerializeSessionException e)
            {
                success = false;
                if (xmlWriter != null)
                {
                    xmlWriter.Close();
                }
                throw new FxSerializeSessionException(e.Message);
            }
            return success;
        }

        /// <summary>
        /// The user edits clones of the three settings groups, so a cancelled dialog leaves the
        /// live settings untouched. On OK, the clones replace the live settings if any group
        /// changed, and all three groups are then pushed to the engine.
        /// </summary>
        public void ShowSettingsForm()
        {
            NetworkInterfaceSettings liveNetworkInterfaceSettings = _currentSession.NetworkInterfaceSettings;
            NetworkInterfaceSettings currentNetworkInterfaceSettings = (NetworkInterfaceSettings)liveNetworkInterfaceSettings.Clone();
            ProtocolSettings currentProtocolSettings = (ProtocolSettings)_currentSession.ProtocolSettings.Clone();
            ObjectSettings currentObjectSettings = (ObjectSettings)_currentSession.ObjectSettings.Clone();

            // The network interface clone is not passed in, so it is placed on the session while
            // the dialog edits that part through the session object itself.
            _currentSession.NetworkInterfaceSettings = currentNetworkInterfaceSettings;
            FrmSettings f = new FrmSettings(currentProtocolSettings, currentObjectSettings, _currentSession, _engineManager.ConnectionManager.IsConnected());
            DialogResult dialogResult = f.ShowDialog();
            // Reads back whatever the dialog left on the session, then restores the live object,
            // so the comparison below is edited versus live.
            currentNetworkInterfaceSettings = _currentSession.NetworkInterfaceSettings;
            _currentSession.NetworkInterfaceSettings = liveNetworkInterfaceSettings;
            if (dialogResult == DialogResult.OK)
            {
                bool update = false;

                // If any one group differs, all three clones are installed together; for example,
                // changing only the object polling rate still replaces the network and protocol
                // groups with their unchanged clones.
                if (!(currentNetworkInterfaceSettings.Equals(_currentSession.NetworkInterfaceSettings))
                    || !(currentProtocolSettings.Equals(_currentSession.ProtocolSettings))
                    || !(currentObjectSettings.Equals(_currentSession.ObjectSettings)))
                {
                    _currentSession.NetworkInterfaceSettings = currentNetworkInterfaceSettings;
                    _currentSession.ProtocolSettings = currentProtocolSettings;
                    _currentSession.ObjectSettings = currentObjectSettings;
                    update = true;
                }
                else
                {
                    // With nothing changed, the engine is updated only if the dialog's
                    // reset-to-default was used.
                    update = f.ResetToDefault;
                }

                if (update)
                {
                    _currentSession.NetworkInterfaceSettings.Update(_engineManager);
                    _currentSession.ProtocolSettings.Update(_engineManager);
                    _currentSession.ObjectSettings.Update(_engineManager);
                }
            }
        }

        /// <summary>
        /// Live network interface settings of the session; StatusBarHandler reads the IP address
        /// and network number from here for its connection text.
        /// </summary>
        public NetworkInterfaceSettings NetworkInterfaceSettings
        {
            get
            {
                return _currentSession.NetworkInterfaceSettings;
            }
        }
        #endregion

        #region private methods
        /// <summary>
        /// Builds the session from the engine; if the stored local settings fail validation, the
        /// user is warned and defaults are used instead.
        /// </summary>
        private void _initParameters()
        {
            _currentSession = new Session(_engineManager);
            if (!_currentSession.IsValid)
            {
                MessageBox.Show(_rsm.GetTextFromKey(eLocalization.KEY_INVALID_LOCAL_SETTINGS), _rsm.GetTextFromKey(eLocalization.KEY_ERROR), MessageBoxButtons.OK, MessageBoxIcon.Warning);
                _currentSession.ResetSettingsToDefault();
            }
        }

        /// <summary>
        /// Appends the UI part of a session. The layout manager's saved stream is inserted
        /// verbatim, followed by one element each for the network, profile and watch views, with
        /// enum values written as integers.
        /// </summary>
        private void _saveUIInfos(XmlWriter xmlWriter)
        {
            Stream stream = _layoutManager.SaveLayout();

            // The stream is read from its current position into a buffer sized to its length and
            // decoded with Encoding.Default; WriteRaw inserts the text unescaped, so the layout
            // data must already be well-formed XML markup.
            byte[] buff = new byte[stream.Length];
            stream.Read(buff, 0, buff.Length);
            xmlWriter.WriteRaw(Encoding.Default.GetString(buff));

            xmlWriter.WriteStartElement(XML_EL_UI_NETWORK_VIEW_TXT);//<NetworkView ViewMode="1" ImgSize="1"> 
            xmlWriter.WriteAttributeString(XML_ATT_NET_VIEW_MODE_TXT, ((int)_UInetMngr.CurrentListViewMode).ToString());
            xmlWriter.WriteAttributeString(XML_ATT_NET_VIEW_IMG_SIZE_TXT, ((int)_UInetMngr.CurrentListViewImageSize).ToString());
            xmlWriter.WriteEndElement();

            xmlWriter.WriteStartElement(XML_EL_UI_PROFILE_VIEW_TXT);//<ProfileView ViewMode="2">
            xmlWriter.WriteAttributeString(XML_ATT_PROF_VIEW_MODE_TXT, ((int)_UIprofMngr.CurrentViewMode).ToString());
            xmlWriter.WriteAttributeString(XML_ATT_PROF_VIEW_SORT_MODE_TXT, ((int)_UIprofMngr.CurrentSortingMode).ToString());
            xmlWriter.WriteEndElement();

            xmlWriter.WriteStartElement(XML_EL_UI_WATCH_VIEW_TXT);//<WatchView ViewMode="0">
            xmlWriter.WriteAttributeString(XML_ATT_WATCH_VIEW_MODE_TXT, ((int)_UIwatMngr.CurrentViewMode).ToString());
            // Watched devices are written only when SerializeDeviceTemplate reports true; watched
            // objects are written in every case, inside the same WatchView element.
            if (_UIwatMngr.SerializeDeviceTemplate(xmlWriter))
            {
                _UIwatMngr.SerializeWatchedDevices(xmlWriter);
            }
            _UIwatMngr.SerializeWatchedObjects(xmlWriter);
            xmlWriter.WriteEndElement();
        }

        /// <summary>
        /// Copies the engine's current network and object parameters into the settings objects
        /// returned by the session after a successful serialize, so the session reflects the values
        /// the engine holds.
        /// </summary>
        private void _updateSettings()
        {
            IObjectParameters objParam = _engineManager.ObjectManager.Parameters;
            INetworkParameters netParam = _engineManager.NetworkManager.NetworkParams;
            ProtocolSettings ps = _currentSession.ProtocolSettings;
            ObjectSettings os = _currentSession.ObjectSettings;
            NetworkInterfaceSettings ni = _currentSession.NetworkInterfaceSettings;

            // update with network settings
            ni.IPAddress = netParam.IPAddress;
            ni.UDPPort = netParam.UDPPort;
            ni.NetworkNumber = netParam.NetworkNumber;
            // Protocol settings take their timeouts from the network parameters, while their retry
            // count and confirm timeout come from the object parameters below.
            ps.WhoIsWaitTimeOut = netParam.WhoIsWaitTimeOut;
            ps.PingWaitTimeOut = netParam.PingWaitTimeOut;

            // update with object settings
            ps.NumberOfRetry = objParam.NumberOfRetry;
            ps.ConfirmRequestTimeout = objParam.ConfirmRequestTimeout;
            os.WritePropertyPriority = objParam.WritePropertyPriority;
            os.DevicePollingRate = objParam.DevicePollingRate;
            os.ObjectPollingRate = objParam.ObjectPollingRate;
        }

        /// <summary>
        /// Builds an open or save dialog limited to *.bcntses files, with a localized title and
        /// filter label; any other dialog type throws.
        /// </summary>
        private FileDialog _getSessionFileDialog(eFileDialogType dialogType)
        {
            string filter = _rsm.GetTextFromKey(eLocalization.KEY_SESSION_DIALOG_FILTER) + " (*.bcntses)|*.bcntses";
            eLocalization localization;
            FileDialog fileDialog = null;

            switch (dialogType)
            {
                case eFileDialogType.Open:
                    fileDialog = new OpenFileDialog();
                    localization = eLocalization.KEY_LOAD_SESSION_DIALOG_TITLE;
                    break;
                case eFileDialogType.Save:
                    fileDialog = new SaveFileDialog();
                    localization = eLocalization.KEY_SAVE_SESSION_DIALOG_TITLE;
                    break;
                default:
                    throw new ApplicationException("");
            }

            fileDialog.Title = _rsm.GetTextFromKey(localization);
            fileDialog.Filter = filter;
            // RestoreDirectory puts the process working directory back after the dialog closes.
            fileDialog.RestoreDirectory = true;

            return fileDialog;
        }
        #endregion
    }
}
