/*
 * Runs the object-details pane: a BACnet grid docked in the right-hand window panel that shows the
 * selected object or controller device. The constructor wires the grid to the engine's object
 * manager, connection status and object-update events. Selection handlers call ShowObject on the
 * grid, and removal, scan and disconnect events clear it. Failed property writes open a single
 * shared report form on the owner's UI thread and log a message. Controller status changes enable
 * the grid only while the current controller is online.
 */
using System;
using System.Resources;

using JALBERIO.Utilities.Tracer;
using JALBERIO.Utilities.DesignByContract;

using JALBERIO.BACnet.Core;

using JALBERIO.FXCommProBacNet.Engine;
using JALBERIO.FXCommProBacNet.Engine.Connection;
using JALBERIO.FXCommProBacNet.Engine.Network;
using JALBERIO.FXCommProBacNet.Engine.Object;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using JALBERIO.FXCommProBacNet.Engine.Services;
using JALBERIO.FXCommProBacNet.UI.Application.ContextMenu;
using JALBERIO.FXCommProBacNet.UI.Application.Forms;
using JALBERIO.FXCommProBacNet.UI.Application.ObjectDetails.GridView;
using JALBERIO.CommPro.UI.Layout;

namespace JALBERIO.FXCommProBacNet.UI.Application.ObjectDetails
{
    public class UIObjectDetailsManager
    {
        private const eDimension _WidthPerc = eDimension.Percentage_20;
        private const eDimension _HeightPerc = eDimension.Percentage_25;

        private ResourceManager _resourcesManager;

        private LayoutManager _layoutManager = null;
        private MainForm _owner = null;

        private BACnetGridView _objectDataGridView = null;

        private IController _selectedController = null;
        private IObjectManager _objectManager = null;

        private FrmWriteReport _frmWriteReport;

        /// <summary>
        /// Event subscriptions are made here and never removed in this class, so the manager stays
        /// attached to the engine for the life of the connection and object managers.
        /// </summary>
        public UIObjectDetailsManager(LayoutManager lM, 
                                      IEngineManager eM,
                                      MainForm owner)
        {
            _resourcesManager = BACnetResourcesManager.Instance();

            _layoutManager = lM;
            _owner = owner;

            _objectManager = eM.ObjectManager;
            _objectDataGridView = new BACnetGridView(eM.ObjectManager, new LoggerCallback(_owner.AddMessageToLogger));
            eM.ConnectionManager.ConnectionStatusChangeEvent += _connectionStatusChangeEventHandler;
            _objectManager.UpdateObjectEvent += _updateObjectEvent;

            _initUI();
        }

        
        #region Public method

        /// <summary>
        /// The owning controller is remembered so that a later removal of that controller can clear
        /// the grid.
        /// </summary>
        public void SelectedObject(object sender, ObjectEventArgs e)
        {
            if (e.Object != null)
            {
                _selectedController = e.Object.Owner;

                _objectDataGridView.ShowObject(e.Object);
            }
        }


        /// <summary>
        /// The selected controller changes even when its device object is not yet explored; in that
        /// case the grid keeps showing whatever it showed before.
        /// </summary>
        public void SelectedController(IController controller)
        {
            LogTracer.WriteMessage("Selected controller " + controller.DeviceId);
            _selectedController = controller;

            if (_selectedController.DeviceObject().IsExplored)
            {
                _objectDataGridView.ShowObject(_selectedController.DeviceObject());
            }
        }

        public void RemoveObject()
        {
            _objectDataGridView.Clear();
        }

        #endregion

        #region Engine event handlers

        public void RemoveProfileEvent(object sender, ServiceEventArgs e)
        {
            _objectDataGridView.Clear();
        }


        /// <summary>
        /// Only the first controller in the event list is compared. If it is the selected one, both
        /// the grid and the selection are cleared.
        /// </summary>
        public void RemoveControllerHandler(object sender, NetworkEventArgs e)
        {
            if (_selectedController == e.controllerList[0])
            {
                _objectDataGridView.Clear();
                _selectedController = null;
            }
        }

        public void ScanCompletedHandler(object sender, EventArgs e)
        {
            _selectedController = null;
            _objectDataGridView.Clear();      
        }

        public void SelectedObjectHandler(object sender, ObjectEventArgs e)
        {
            _objectDataGridView.ShowObject(e.Object);
        }

        /// <summary>
        /// Status events for controllers other than the object manager's current one are ignored,
        /// so the grid follows only the current controller's online state.
        /// </summary>
        public void ControllerStatusHandler(object sender, NetworkEventArgs e)
        {
            if (e.controllerList[0] == _objectManager.CurrentController())
            {
                if (_objectManager.CurrentController().NetworkStatus == NetworkStatus.Online)
                {
                    _objectDataGridView.EnableGridView(true);
                }
                else
                {
                    _objectDataGridView.EnableGridView(false);
                }
            }
        }

        #endregion

        #region Protected methods

        /// <summary>
        /// The grid control becomes the details window in the right panel, in vertical orientation,
        /// with 40 and 60 percent dimensions.
        /// </summary>
        protected void _initUI()
        {
            _layoutManager.AddWindow(
                    eWindowIDs.KEY_WIN_DETAILS_VIEW.ToString(),
                    (int)eWindowPanels.Right,
                    _objectDataGridView.GridControl(),
                    0,
                    eWindowOrientation.Vertical,
                    eDimension.Percentage_40,
                    eDimension.Percentage_60);
        }



        #region Write reply UI
        /// <summary>
        /// Property updates matter here only when they failed: a successful write produces no
        /// report and no log entry.
        /// </summary>
        private void _updateObjectEvent(object sender, ObjectEventArgs e)
        {
            if (e.ObjectOperation == ObjectOperation.eObjectPropertyUpdated)
            {
                ObjectPropertyEventArgs pe = e as ObjectPropertyEventArgs;

                Check.Ensure(pe != null);

                if (pe.OperationStatus != OperationStatus.eSuccess)
                {
                    _showReportForm(pe);                    

                    UpdateObject(e);

                    string secErrorStr = " property write denied ";

                    // Only error code 40 adds the " property write denied " text. Any other code
                    // logs, for example, "WriteProperty Failed: Object: <name> Property: <id>".
                    if (pe.ErrorCode != 40)
                        secErrorStr = "";

                    _owner.AddMessageToLogger("WriteProperty Failed: " + secErrorStr + "Object: " + e.Object.Name () + " Property: " + (eBACnetPropertyIdentifier)pe.PropertyId);
                }
            }
            else if (e.ObjectOperation == ObjectOperation.eObjectUpdated)
            {
                UpdateObject(e);
            }
        }


        /// <summary>
        /// A false status means the connection dropped, so the shown object is cleared.
        /// </summary>
        private void _connectionStatusChangeEventHandler(object sender, ConnectionEventArgs e)
        {
            if (!e.ConnectionStatus)
            {
                RemoveObject();
            }
        }


        private delegate void ShowReportFormCallBack(ObjectPropertyEventArgs e);

        /// <summary>
        /// Engine events may arrive on a worker thread, so the call is re-posted to the owner
        /// form's thread before any form is touched.
        /// </summary>
        private void _showReportForm(ObjectPropertyEventArgs e)
        {
            if (_owner.InvokeRequired)
            {
                ShowReportFormCallBack c = new ShowReportFormCallBack(_showReportForm);

                _owner.Invoke(c, new object[] { e });

            }
            else
            {
                // One report form is reused for every failure; each new failure overwrites its
                // content and brings it to the front.
                if (_frmWriteReport == null)
                {
                    _frmWriteReport = new FrmWriteReport();
                    _frmWriteReport._formClosing += _frmWriteReport_formClosing;
                }

                _frmWriteReport.SetReportInfo(e.Object, e.PropertyId, e.ErrorCode);

                _frmWriteReport.Show();
                _frmWriteReport.BringToFront();
            }
        }

        /// <summary>
        /// The reference is dropped on close so that the next failure creates a new form instead of
        /// showing a closed one.
        /// </summary>
        void _frmWriteReport_formClosing(object sender, EventArgs e)
        {
            _frmWriteReport._formClosing -= _frmWriteReport_formClosing;
            _frmWriteReport = null;
        }

        #endregion

        private void UpdateObject(ObjectEventArgs e)
        {
        }
        #endregion
    }
}
