/*
 * Loads a saved session from an XML document while showing its progress. The constructor wraps the
 * document in a reader that skips comments and whitespace, builds the report list and subscribes
 * to the engine's serialization event. When the form is shown, it closes any open connection,
 * reads the watch view straight from the document and passes the shared reader to the engine's
 * LoadSession together with a progress callback. The progress callback reports each device. The
 * serialization event writes operation rows and, on success, reads the rest of the UI settings
 * from wherever LoadSession left that same reader. Closing the form unsubscribes from the event
 * and closes the reader.
 */
using System;
using System.Drawing;
using System.Xml;
using System.Data;
using System.Text;
using System.Windows.Forms;
using System.IO;

using JALBERIO.Common.Utilities;
using JALBERIO.Common.Items;

using JALBERIO.FXCommProBacNet.Engine;
using JALBERIO.FXCommProBacNet.Engine.Services;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using JALBERIO.FXCommProBacNet.UI.PluginLoader;
using System.Xml.XPath;

using JALBERIO.FXCommProBacNet.UI.Application.Network;
using JALBERIO.FXCommProBacNet.UI.Application.ObjectDetails;
using JALBERIO.FXCommProBacNet.UI.Application.Profile;
using JALBERIO.FXCommProBacNet.UI.Application.Watch;
using JALBERIO.CommPro.UI.Layout;

namespace JALBERIO.FXCommProBacNet.UI.Application.Session
{
    public partial class frmSession : Form
    {
        #region Member Variables

        /// <summary>
        /// Picks which cell _writeReport fills: eOperation starts a new row, while eStatus and
        /// eDescription set sub-items 1 and 2 of the newest row.
        /// </summary>
        private enum eReportTextType
        {
            eOperation,
            eStatus,
            eDescription
        }

        /// <summary>
        /// Column widths are percentages of the list view's width and are applied in _InitUI; with
        /// the 665 px list this gives 665*30/100 = 199 px for both the operation and status
        /// columns.
        /// </summary>
        private const int REPORT_COLUMN_OPERATION_PERCENT = 30;
        private const int REPORT_COLUMN_STATUS_PERCENT = 30;
        private const int REPORT_COLUMN_DESCRIPTION_PERCENT = 40;

        private UINetworkManager _UInetMngr;
        private UIObjectDetailsManager _UIdetMngr;
        private UIProfileManager _UIprofMngr;
        private UIWatchManager _UIwatMngr;
        private IEngineManager _engineManager;
        private LayoutManager _layoutManager;
        private BACnetResourcesManager _rsm;
        /// <summary>
        /// Forward-only reader over _xmlDoc, used in turn by the engine's LoadSession and by
        /// _loadUIInfos, and closed in _releaseAllResources.
        /// </summary>
        private XmlReader _xmlReader;
        private XmlDocument _xmlDoc;

        #endregion

        #region Constructor

        /// <summary>
        /// The reader has to exist before _InitUI runs, because _InitUI builds the window title
        /// from its BaseURI. The event subscription made at the end is removed again in
        /// _releaseAllResources.
        /// </summary>
        public frmSession(UINetworkManager UInM, UIObjectDetailsManager UIdM, UIProfileManager UIpM,
                          UIWatchManager UIwM, IEngineManager eM, LayoutManager lM, XmlDocument xmlDoc)
        {
            _rsm = BACnetResourcesManager.Instance();

            _xmlDoc = xmlDoc;

            // The wrapping settings drop comments and whitespace, so each Read in _loadUIInfos
            // moves to a node other than those.
            XmlNodeReader xNodeReader = new XmlNodeReader(_xmlDoc);

            //Create XMl Document reader
            XmlReaderSettings xSettings = new XmlReaderSettings();
            xSettings.IgnoreComments = true;
            xSettings.IgnoreWhitespace = true;
            _xmlReader = XmlReader.Create(xNodeReader, xSettings);

            #region Form Initialization

            InitializeComponent();
            _InitUI();

            #endregion



            _UInetMngr = UInM;
            _UIdetMngr = UIdM;
            _UIprofMngr = UIpM;
            _UIwatMngr = UIwM;

            _engineManager = eM;
            _layoutManager = lM;

            _engineManager.SerializeSessionEvent += new EventHandler<SerializeEventArgs>(_SerializeSessionEvent);
        }

        #endregion

        #region Form Members

        /// <summary>
        /// DoEvents handles pending window messages, such as painting, before the long load begins.
        /// The watch info is read from the DOM before LoadSession starts consuming _xmlReader.
        /// </summary>
        private void frmSession_Shown(object sender, EventArgs e)
        {
            System.Windows.Forms.Application.DoEvents();

            if (_engineManager.ConnectionManager.IsConnected())
            {
                _engineManager.ConnectionManager.Close();
            }

            _loadWatchInfo();
            _engineManager.LoadSession(_xmlReader, OperationServiceProgressCallBack);
        }

        private void frmSession_FormClosing(object sender, FormClosingEventArgs e)
        {
            _releaseAllResources();
        }

        /// <summary>
        /// Works on the button's Tag, which _InitUI sets to KEY_ABORT and _SerializeSessionEvent
        /// switches to KEY_OK. OK closes the form, which raises FormClosing. Abort asks the engine
        /// to stop and disables the button until a final status turns it into OK.
        /// </summary>
        private void _btnOk_Abort_Click(object sender, EventArgs e)
        {
            if((eLocalization)((Button)sender).Tag == eLocalization.KEY_OK)
            {
                Close();
            }
            else
            {
                _engineManager.AbortCurrentService();
                btnOk_Abort.Enabled = false;
            }
        }

        #endregion

        #region Event Definitions

        /// <summary>
        /// Turns each serialization status into a report text, colour and column. If no case
        /// matches, the defaults still add an operation row with empty text. On eSuccess,
        /// _loadUIInfos runs first, so its layout rows appear above the "session loaded" row.
        /// </summary>
        private void _SerializeSessionEvent(object sender, SerializeEventArgs e)
        {
            bool showButton = false;
            string txt = string.Empty;
            Color txtClr = lstvReport.ForeColor;
            eReportTextType txtType = eReportTextType.eOperation;

            System.Windows.Forms.Application.DoEvents();

            switch (e.SerializeOperationStatus)
            {
                case SerializeOperationStatus.eSuccess:
                    _loadUIInfos();

                    txt = _rsm.GetTextFromKey(eLocalization.KEY_SESSION_LOADED);
                    txtClr = System.Drawing.Color.Green;
                    showButton = true;
                    break;

                case SerializeOperationStatus.eError:
                    // Error and abort push the bar to 100, the default ProgressBar maximum,
                    // because the load will not advance it any further.
                    _setProgressBarValue(_OperationProgressBar, 100);
                    txt = _rsm.GetTextFromKey(eLocalization.KEY_LOAD_SESSION_ERROR);
                    txtClr = System.Drawing.Color.Red;
                    showButton = true;
                    break;

                case SerializeOperationStatus.eAbort:
                    _setProgressBarValue(_OperationProgressBar, 100);
                    txt = _rsm.GetTextFromKey(eLocalization.KEY_LOAD_SESSION_ABORTED);
                    txtClr = System.Drawing.Color.Red;
                    showButton = true;
                    break;

                case SerializeOperationStatus.eConnectionLoading:
                    txt = _rsm.GetTextFromKey(eLocalization.KEY_SESSION_CONNECTION_OPENING);
                    break;

                case SerializeOperationStatus.eConnectionSettings:
                    // Written into the description cell of the last row, next to the
                    // connection-opening row added for eConnectionLoading.
                    txt = "IP: " + _engineManager.ConnectionManager.ConnectionParams.IPAddress +
                          ", UDP Port: " + _engineManager.ConnectionManager.ConnectionParams.UDPPort +
                          ", Net Number: " + _engineManager.NetworkManager.NetworkParams.NetworkNumber;
                    txtClr = System.Drawing.Color.SteelBlue;
                    txtType = eReportTextType.eDescription;
                    break;

                case SerializeOperationStatus.eOperationFailed:
                    txt = _rsm.GetTextFromKey(eLocalization.KEY_SESSION_OPERATION_FAILED);
                    txtClr = Color.Red;
                    txtType = eReportTextType.eStatus;
                    break;

                case SerializeOperationStatus.eOperationDone:
                    txt = _rsm.GetTextFromKey(eLocalization.KEY_SESSION_OPERATION_DONE);
                    txtClr = Color.Green;
                    txtType = eReportTextType.eStatus;
                    break;
            }

            _writeReport(txt, txtType, txtClr);

            // Only success, error and abort reach this block. It stops the endless progress
            // animation and turns the button into OK, so that the next click closes the form
            // instead of aborting.
            if (showButton == true)
            {
                osProgress.AutoProgress = false;
                osProgress.Position = 0;

                btnOk_Abort.Text = _rsm.GetTextFromKey(eLocalization.KEY_OK);
                btnOk_Abort.Tag = eLocalization.KEY_OK;
                btnOk_Abort.Enabled = true;
            }
        }

        #endregion

        #region Form Members

        private void _InitUI()
        {
            string xmlFileName = string.Empty;
            ColumnHeader header = null;

            xmlFileName = _xmlReader.BaseURI.Substring(_xmlReader.BaseURI.LastIndexOf("/") + 1);
            this.Text = _rsm.GetTextFromKey(eLocalization.KEY_SESSION_FORM_TITLE) + ": " + xmlFileName;

            btnOk_Abort.Text = _rsm.GetTextFromKey(eLocalization.KEY_ABORT);
            btnOk_Abort.Tag = eLocalization.KEY_ABORT;

            lstvReport.View = View.Details;
            lstvReport.GridLines = true;

            // The columns are added in the order operation, status, description, which fixes the
            // sub-item indices 0, 1 and 2 that _writeReport writes to.
            header = lstvReport.Columns.Add(_rsm.GetTextFromKey(eLocalization.KEY_SESSION_REPORT_OPERATION_COLUMN_TITLE));
            header.Width = (lstvReport.Width * REPORT_COLUMN_OPERATION_PERCENT) / 100;

            header = lstvReport.Columns.Add(_rsm.GetTextFromKey(eLocalization.KEY_SESSION_REPORT_STATUS_COLUMN_TITLE));
            header.Width = (lstvReport.Width * REPORT_COLUMN_STATUS_PERCENT) / 100;

            header = lstvReport.Columns.Add(_rsm.GetTextFromKey(eLocalization.KEY_SESSION_REPORT_DESCRIPTION_COLUMN_TITLE));
            header.Width = (lstvReport.Width * REPORT_COLUMN_DESCRIPTION_PERCENT) / 101;

            osProgress.BackColor = panelEx1.Style.BackColor2.Color;
            osProgress.Focus();
            osProgress.Visible = true;

            _OperationProgressBar.Value = 0;
            _OperationProgressBar.Visible = true;

            Shown += new EventHandler(frmSession_Shown);
            FormClosing += new FormClosingEventHandler(frmSession_FormClosing);
            btnOk_Abort.Click += new EventHandler(_btnOk_Abort_Click);

        }

        /// <summary>
        /// The watch manager is cleared first, so a document with no UI or WatchView node still
        /// leaves it empty and returns without error. The WatchView node is written out to a memory
        /// stream and read back through its own reader, so reading it does not move the shared
        /// _xmlReader.
        /// </summary>
        private void _loadWatchInfo()
        {
            _clearSessionInfo();

            XmlElement root = _xmlDoc.DocumentElement;

            try
            {
                XmlNode uiNode = root.SelectSingleNode("UI");

                if (uiNode == null)
                {
                    return;
                }
                #region Load Watch Infos
                XmlNode watchNode = uiNode.SelectSingleNode("WatchView");

                if (watchNode == null)
                {
                    return;
                }

                MemoryStream watchStream = new MemoryStream();
                XmlWriter watchWriter = XmlWriter.Create(watchStream);
                watchNode.WriteTo(watchWriter);
                watchWriter.Flush();
                watchStream.Position = 0;
                XmlReader reader = XmlReader.Create(watchStream);

                // For the three known names, the reader is handed on without an extra Read, so the
                // loop moves only as far as those loaders advance it. Any other node is skipped
                // with one Read until EOF.
                reader.Read();
                do
                {
                    switch (reader.Name)
                    {
                        case "DeviceTemplate":
                            _loadDeviceTemplate(reader);
                            break;

                        case "WatchedDevices":
                            _loadWatchedDevices(reader);
                            break;

                        case "WatchedObjects":
                            _loadWatchedObjects(reader);
                            break;
                        default:
                            reader.Read();
                            break;
                    }
                } while (!reader.EOF);
                #endregion
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

        private void _clearSessionInfo()
        {
            _UIwatMngr.ClearSessionInfo();
        }

        private void _loadDeviceTemplate(XmlReader reader)
        {
            try
            {
                _UIwatMngr.LoadDeviceTemplate(reader);
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

        private void _loadWatchedDevices(XmlReader reader)
        {
            try
            {
                _UIwatMngr.LoadWatchedDevices(reader);
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

        private void _loadWatchedObjects(XmlReader reader)
        {
            try
            {
                _UIwatMngr.LoadWatchedObjects(reader);
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

        /// <summary>
        /// Goes on reading _xmlReader from where LoadSession left it. If the first Read hits EOF, a
        /// failed status is reported. In either case the progress bar ends at 100.
        /// </summary>
        private void _loadUIInfos()
        {
            Color txtColor = lstvReport.ForeColor;
            XmlReader uiReader = null;

            _writeReport(_rsm.GetTextFromKey(eLocalization.KEY_SESSION_UI_LAYOUT_LOADING),
                         eReportTextType.eOperation, txtColor);


            _xmlReader.Read();
            if (!_xmlReader.EOF)
            {
                // The subtree at the current node is serialised to text, encoded with
                // Encoding.Default and passed to the layout manager as a stream.
                uiReader = _xmlReader.ReadSubtree();
                uiReader.Read();
                Stream s = new MemoryStream(Encoding.Default.GetBytes(uiReader.ReadOuterXml()));
                uiReader.Close();
                _layoutManager.LoadLayout(s);
                // Closing the subtree reader leaves the outer reader on that subtree's end tag.
                // Each Read here then moves to the next element, whose attributes hold network,
                // profile and watch settings in that order. Convert.ToInt32 returns 0 for a
                // missing attribute, so that enum gets its value 0.
                _xmlReader.Read();
                _UInetMngr.SetListViewImageSize((NetworkListViewImageSize)Convert.ToInt32(_xmlReader.GetAttribute("ImgSize")));
                _UInetMngr.SetListViewMode((NetworkListViewMode)Convert.ToInt32(_xmlReader.GetAttribute("ViewMode")));
                _xmlReader.Read();
                _UIprofMngr.SetProfileViewMode((ProfileViewMode)Convert.ToInt32(_xmlReader.GetAttribute("ViewMode")));
                _UIprofMngr.SortObjects((SortingMode)Convert.ToInt32(_xmlReader.GetAttribute("SortMode")));
                _xmlReader.Read();
                _UIwatMngr.SetViewMode((UIWatchManager.WatchViewMode)(Convert.ToInt32(_xmlReader.GetAttribute("ViewMode"))));

                txtColor = System.Drawing.Color.Green;
                _writeReport(_rsm.GetTextFromKey(eLocalization.KEY_SESSION_OPERATION_DONE),
                             eReportTextType.eStatus, txtColor);
            }
            else
            {
                txtColor = System.Drawing.Color.Red;
                _writeReport(_rsm.GetTextFromKey(eLocalization.KEY_SESSION_OPERATION_FAILED),
                    eReportTextType.eStatus, txtColor);
            }

            _setProgressBarValue(_OperationProgressBar, 100);
        }

        delegate void setProgressBarValueCallback(ProgressBar pBar, int Val);
        /// <summary>
        /// When called from a worker thread, the method re-invokes itself on the form's UI thread
        /// through a synchronous Invoke and sets Value there.
        /// </summary>
        private void _setProgressBarValue(ProgressBar pBar, int Val) 
        {
            if (pBar.InvokeRequired)
            {
                setProgressBarValueCallback D = new setProgressBarValueCallback(_setProgressBarValue);
                this.Invoke(D, pBar, Val);
            }
            else
            {
                pBar.Value = Val;
            }
        }
        /// <summary>
        /// Called from the progress callback for each device. An empty ReportCodes list marks the
        /// start of the device and adds a "loading &lt;name&gt;..." row. Otherwise only the first
        /// code sets the status of the newest row: success is green, every other code is red. A
        /// code the switch does not cover shows the OPERATION_DONE text in red.
        /// </summary>
        private void _deviceLoading(DeviceSerializationInfo devInfo)
        {
            Color txtColor = Color.Red;
            eLocalization txtVal = eLocalization.KEY_SESSION_OPERATION_DONE;

            if (devInfo.ReportCodes.Count == 0)
            {
                txtColor = lstvReport.ForeColor;

                _writeReport("loading " + devInfo.Name + "...",
                             eReportTextType.eOperation, txtColor);

                return;
            }

            switch (devInfo.ReportCodes[0])
            {
                case SerializationResult.eDeviceSuccessLoaded:
                    txtVal = eLocalization.KEY_SESSION_OPERATION_DONE;
                    txtColor = Color.Green;
                    break;

                case SerializationResult.eDeviceNotFound:
                    txtVal = eLocalization.KEY_SESSION_DEVICE_NOT_FOUND;
                    break;

                case SerializationResult.eDeviceIdMismatch:
                    txtVal = eLocalization.KEY_SESSION_DEVICE_ID_MISMATCH;
                    break;

                case SerializationResult.eApplicationIdMismatch:
                    txtVal = eLocalization.KEY_SESSION_APPLICATION_ID_MISMATCH;
                    break;

                case SerializationResult.eFamilyIdMismatch:
                    txtVal = eLocalization.KEY_SESSION_FAMILY_ID_MISMATCH;
                    break;

                case SerializationResult.eDeviceInconsistent:
                    txtVal = eLocalization.KEY_SESSION_DEVICE_INCONSISTENT;
                    break;
            }

            //Report.
            _writeReport(_rsm.GetTextFromKey(txtVal), eReportTextType.eStatus, txtColor);
        }

        /// <summary>
        /// eStatus and eDescription need at least one row, because they index Items.Count - 1,
        /// which is -1 on an empty list.
        /// </summary>
        private void _writeReport(string text, eReportTextType txtType, System.Drawing.Color txtColor)
        {
            ListViewItem item = null;

            switch (txtType)
            {
                case eReportTextType.eOperation:
                    item = new ListViewItem(text);
                    item.ForeColor = txtColor;
                    // Without this, the per-cell colours set later for the status and description
                    // cells would be overridden by the item's style.
                    item.UseItemStyleForSubItems = false;
                    lstvReport.Items.Add(item);

                    // The two empty sub-items create indices 1 and 2, which eStatus and
                    // eDescription write to.
                    item.SubItems.Add(string.Empty);
                    item.SubItems.Add(string.Empty);
                    item.EnsureVisible();
                    break;

                case eReportTextType.eStatus:
                    item = lstvReport.Items[lstvReport.Items.Count - 1];
                    item.SubItems[1].Text = text;
                    item.SubItems[1].ForeColor = txtColor;
                    break;

                case eReportTextType.eDescription:
                    item = lstvReport.Items[lstvReport.Items.Count - 1];
                    item.SubItems[2].Text = text;
                    item.SubItems[2].ForeColor = txtColor;
                    break;

                default:
                    break;
            }
        }

        #endregion

        private void OperationServiceProgressCallBack(ServiceProgressEventArgs pbea)
        {
            // The cast assumes the engine always sends SessionProgressEventArgs here; any other
            // argument type would throw an InvalidCastException.
            DeviceSerializationInfo devInfo = ((SessionProgressEventArgs)pbea).DeviceInfo;

            _setProgressBarValue(_OperationProgressBar, pbea.ProgressValue);

            if (devInfo != null)
            {
                _deviceLoading(devInfo);
            }
        }

        #region Session Operation Methods

        private void _releaseAllResources()
        {
            // Delegates compare equal by target and method, so this new delegate removes the
            // handler that was added in the constructor.
            _engineManager.SerializeSessionEvent -= new EventHandler<SerializeEventArgs>(_SerializeSessionEvent);

            if (_xmlReader != null)
            {
                _xmlReader.Close();
            }
        }

        #endregion
    }
}
