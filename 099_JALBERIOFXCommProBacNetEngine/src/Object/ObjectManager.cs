/*
 * Manages which BACnet object is selected, keeps the polling manager in step with that selection,
 * and turns reads and writes of object properties into worker requests. Selection, writes and
 * profile exploration each build a request through the object's IObjectRequestProvider. The
 * request is enqueued on the shared worker only when its queue is not full; otherwise it is
 * dropped, and the caller gets false or nothing. Results come back asynchronously through the
 * worker's ResultEvent, where explore and write outcomes are mapped to an OperationStatus and
 * raised again as ExploreObjectEvent or UpdateObjectEvent. Parameter edits reach the driver
 * settings and polling rates only once ParameterChanged is fired.
 */
#region Using Directives

using System;
using System.Collections.Generic;
using JALBERIO.FXCommProBacNet.Engine.Core;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel.Maker;
using JALBERIO.FXCommProBacNet.Engine.AsyncEngine;
using JALBERIO.FXCommProBacNet.Engine.AsyncEngine.Procedure;
using JALBERIO.FXCommProBacNet.Engine.Services.FxJoBProtocol;
using JALBERIO.FxCommProBACnet.Driver;
using JALBERIO.FxCommProBACnet.Driver.BACnetServices;
using JALBERIO.BACnet.Core;
using JALBERIO.FXCommProBacNet.Engine.Watch;
using JALBERIO.Utilities.DesignByContract;

#endregion


namespace JALBERIO.FXCommProBacNet.Engine.Object {
    [Serializable]
    class ObjectManager : BaseEngineManager, IObjectManager {
        #region Private Data
        /// <summary>
        /// Exposed through Parameters; its ParameterChanged event is the path by which edits reach
        /// the driver and the polling manager.
        /// </summary>
        ObjectParameters _objParameters;
        IObjectAccessService _objectAccessService;
        IBACnetDriverSettings _driverSettings;
        IBACnetDriver _bacnetDriver;
        /// <summary>
        /// Set from the selected object's Owner in SelectObject and cleared by RemoveProfile.
        /// </summary>
        IController _currentController;
        /// <summary>
        /// Decides which object leaves polling on the next selection, and filters explore results
        /// in _worker_ResultEvent.
        /// </summary>
        ICommProObject _currentSelectedObject;
        /// <summary>
        /// Consulted before an object is removed from polling, so that objects under watch keep
        /// being polled after they lose the selection.
        /// </summary>
        IWatchManager _iWatchManager;
        #endregion

        #region Events
        //============================================================
        // events
        //============================================================
        public event EventHandler<ObjectEventArgs> ExploreObjectEvent;
        public event EventHandler<ObjectEventArgs> UpdateObjectEvent;
        #endregion

        #region Constructors
        //============================================================
        // constructors
        //============================================================
        public ObjectManager(Worker w, IBACnetDriver d, PollingManager m, IWatchManager watchM)
            : base(w, m) {

            // From here on, every finished worker procedure passes through _worker_ResultEvent,
            // whatever its status.
            _worker.ResultEvent += new Worker.ResultEventHandler(_worker_ResultEvent);
            // The cast throws InvalidCastException if the driver returns a service of another type
            // for objectAccess.
            _objectAccessService = (IObjectAccessService)d.GetService(ServiceTypeEnum.objectAccess);
            _bacnetDriver = d;
            _driverSettings = _bacnetDriver.DriverSettings();
            _iWatchManager = watchM;
            //============================================================
            // construct parameters
            //============================================================
            _objParameters = new ObjectParameters();
            // Retry count and confirm timeout start from the driver's current settings; the
            // polling rates and write priority keep the ObjectParameters defaults.
            _objParameters.NumberOfRetry = _driverSettings.GeneralSettings.Nretry;
            _objParameters.ConfirmRequestTimeout = d.DriverSettings().GeneralSettings.ConfirmRequestTimeout;
            // Setting a property on the parameters changes nothing in the driver by itself; the
            // values are applied only when FireParameterChanged raises this event.
            _objParameters.ParameterChanged += new EventHandler<EventArgs>(_parameterChanged);
        }
        #endregion

        #region private methods

        /// <summary>
        /// Timeout and retry are written into the cached driver settings, and the whole settings
        /// object is handed back to the driver. The device polling rate and the ObjectMaker default
        /// poll rate are then updated from the same parameters.
        /// </summary>
        private void _parameterChanged(object sender, EventArgs e) {
            _driverSettings.GeneralSettings.ConfirmRequestTimeout = _objParameters.ConfirmRequestTimeout;
            _driverSettings.GeneralSettings.Nretry = _objParameters.NumberOfRetry;
            _bacnetDriver.DriverSettings(_driverSettings);
            _pollingManager.SetDevicePollingRate(_objParameters.DevicePollingRate);
            ObjectMaker.Instance().DefaultPollRate = _objParameters.ObjectPollingRate;
            //---- Update PrivateTransfer's instance with modified Values
            PrivateTransfertWrapper.Instance(_bacnetDriver);
        }

        public IObjectParameters Parameters {
            get {
                return _objParameters;
            }
        }

        /// <summary>
        /// The current controller.
        /// </summary>
        public IController CurrentController() {
            return _currentController;
        }

        /// <summary>
        /// The current selecte object.
        /// </summary>
        public ICommProObject CurrentObject() {
            return _currentSelectedObject;
        }
        /// <summary>
        /// Selects the object, adding it to the polling manager and enqueueing a full read
        /// if it has not been explored yet, or a read on select otherwise.
        /// </summary>
        /// <param name="obj">The object to select</param>
        public void SelectObject(ICommProObject obj) {
            // The controller follows the owner of the newly selected object, so selecting an
            // object of another controller switches the current controller too.
            if (_currentController != obj.Owner) {
                _currentController = obj.Owner;
            }
            // Precondition: every request below is built by casting the object to
            // IObjectRequestProvider.
            Check.Require(obj is IObjectRequestProvider);
            // Polling changes happen only when the selection really changes; reselecting the same
            // object skips them but still enqueues a fresh read at the end.
            if (_currentSelectedObject != obj) {
                if (_currentSelectedObject != null) {
                    // An object under watch stays in the polling manager after losing the
                    // selection, so the watch keeps its polling.
                    if (!_iWatchManager.isUnderWatch(_currentSelectedObject)) {
                        _pollingManager.RemoveObject(_currentSelectedObject);
                    }
                }
                _pollingManager.AddObject(obj);
                _currentSelectedObject = obj;
                _pollingManager.CurrentSelectedObject = _currentSelectedObject;
            }
            // Unexplored objects get an eAll read, explored ones an eOnSelect read. The bool
            // result is ignored, so with a full worker queue no read is sent for this selection.
            _createReadRequest(_currentSelectedObject);
        }

        /// <summary>
        /// Sets the none object as the current object
        /// </summary>
        public void RemoveProfile() {
            // Same deselection rule as SelectObject: the object leaves polling only when the watch
            // manager is not watching it.
            if (_currentSelectedObject != null)
            {
                if (!_iWatchManager.isUnderWatch(_currentSelectedObject))
                {
                    _pollingManager.RemoveObject(_currentSelectedObject);
                }
            }
            _currentSelectedObject = null;
            _pollingManager.CurrentSelectedObject = null;
            _currentController = null;
        }

        /// <summary>
        /// Write object property
        /// </summary>
        public bool WriteObjectProperty(ICommProObject obj, BACnetProperty property, string newValue) {
            bool ret = false;
            // A null request makes the method return false without touching the property.
            WorkerRequest request = ((IObjectRequestProvider)obj).CreateObjectWriteRequest(0);
            if (request != null) {
                WritePropertyProcedureParams paramz = request.ProcedureParameters as WritePropertyProcedureParams;
                paramz.PropertyId = property.BACnetPropertyIdentifier;
                paramz.NewValue = newValue;
                // Priority comes from the parameters, whose getter requires a value from 1 to 16.
                paramz.Priority = _objParameters.WritePropertyPriority;
                //
                // ONLY when they write to a commandable property does the comm qualifier matter.
                //
                if (property.CommissioningQualifiers.IsCommandable) {
                    // The override flag is set before the request is queued. _worker_ResultEvent
                    // sets it back to false when the write fails, either at procedure level or
                    // with a device write error.
                    property.CommissioningQualifiers.IsOverride = true;
                }

                // Returns false when the worker queue is full; the request is then dropped.
                ret = _enqueueWriteRequest(request);
            }
            return ret;
        }

        /// <summary>
        /// Relinquish a IObject
        /// </summary>
        public bool RelinquishObjectProperty(ICommProObject obj, BACnetProperty property) {
            bool ret = false;
            WorkerRequest request = ((IObjectRequestProvider)obj).CreateObjectWriteRequest(0);
            if (request != null) {
                WritePropertyProcedureParams paramz = request.ProcedureParameters as WritePropertyProcedureParams;
                paramz.PropertyId = property.BACnetPropertyIdentifier;
                // The property's current value is sent along with Relinquish set. If the procedure
                // does not complete, the result handler leaves IsOverride unchanged for relinquish
                // writes.
                paramz.NewValue = property.Value;
                paramz.Priority = _objParameters.WritePropertyPriority;
                paramz.Relinquish = true;
                ret = _enqueueWriteRequest(request);
            }
            return ret;
        }

        public bool ReadObjectProperty(ICommProObject obj, BACnetProperty property) {
            throw new NotImplementedException("ReadObjectProperty");
        }

        /// <summary>
        /// Explore a profile
        /// </summary>
        /// <param name="objList">The objects to explore</param>
        public void ExploreObjectsProfile(List<ICommProObject> objList) {
            // Each object gets the same explored/unexplored choice as in SelectObject. Requests
            // that meet a full queue are dropped silently, and explore results for objects other
            // than the selected one raise no ExploreObjectEvent.
            foreach (ICommProObject obj in objList) {
                _createReadRequest(obj);
            }
        }

        /// <summary>
        /// Enqueues an on-poll read request for each object
        /// </summary>
        /// <param name="objList">The objects to read</param>
        public void EnqueueReadOnPollRequest(List<ICommProObject> objList) {
            // queue for read
            foreach (ICommProObject obj in objList) {
                // On-poll reads are built whether or not the object is explored; a null request or
                // a full queue skips that object and the loop goes on.
                WorkerRequest request = ((IObjectRequestProvider)obj).CreateObjectReadRequest(1, ReadProcedureType.eOnPoll);
                if (request != null) {
                    if (!_worker.IsFull) {
                        _worker.Enqueue(request);
                    }
                }
            }
        }

        /// <summary>
        /// Chooses the read kind from IsExplored: an object with IsExplored false gets eAll, one
        /// with IsExplored true gets eOnSelect. Returns true only when the request was actually
        /// queued.
        /// </summary>
        private bool _createReadRequest(ICommProObject obj) {
            bool ret = false;
            WorkerRequest request = null;
            if (obj.IsExplored == false) {
                request = ((IObjectRequestProvider)obj).CreateObjectReadRequest(1, ReadProcedureType.eAll);
            } else {
                request = ((IObjectRequestProvider)obj).CreateObjectReadRequest(1, ReadProcedureType.eOnSelect);
            }
            if (request != null) {
                if (!_worker.IsFull) {
                    _worker.Enqueue(request);
                    ret = true;
                }
            }
            return ret;
        }
        //============================================================
        // enqueue a write request
        //============================================================
        private bool _enqueueWriteRequest(WorkerRequest request) {
            // Same queue gate as the reads: false when the request is null or the worker is full.
            bool ret = false;
            if (request != null) {
                if (!_worker.IsFull) {
                    _worker.Enqueue(request);
                    ret = true;
                }
            }
            return ret;
        }

        void _worker_ResultEvent(object sender, WorkerEventArgs wea) {
            // Read results that are not OK raise no event at all.
            if (wea.Status == ProcedureStatus.Completed) {
                // Both explore kinds are handled alike; a Result of Success maps to eSuccess,
                // anything else to eError.
                if (wea.ProcedureType == ProcedureType.ReadExplore
                    || wea.ProcedureType == ProcedureType.ReadExploreLight) {
                    OperationStatus status = OperationStatus.eError;
                    if (wea.Result == ProcedureResult.Success) {
                        status = OperationStatus.eSuccess;
                    }
                    ReadObjectProcedureParams paramz = wea.ProcedureParam as ReadObjectProcedureParams;
                    if (ExploreObjectEvent != null) {
                        //============================================================
                        // Only fire the event for the selected object
                        //============================================================
                        if (_currentSelectedObject == paramz.Object) {
                            ExploreObjectEvent(this, new ObjectEventArgs(_currentSelectedObject, ObjectOperation.eObjectExplored, status));
                        }
                    }
                } else if (wea.ProcedureType == ProcedureType.WriteProperty) {
                    WritePropertyProcedureParams paramz = wea.ProcedureParam as WritePropertyProcedureParams;
                    Check.Ensure(paramz != null);
                    OperationStatus status = OperationStatus.eError;
                    // The procedure's result is checked first; the device's own write result is
                    // then checked on its own.
                    if (wea.Result == ProcedureResult.Success) {
                        // A completed procedure can still carry a device-side error in
                        // WriteResult, which becomes eWritePropertyError instead of success.
                        if (paramz.WriteResult() == BACnetUtility.kNoError) {
                            status = OperationStatus.eSuccess;
                        } else {
                            status = OperationStatus.eWritePropertyError;

                            if (paramz.WriteResult() != BACnetUtility.kNoError) {
                                // On a device error, the override flag set by WriteObjectProperty
                                // is cleared on the property found by id in the written object's
                                // property list.
                                ICommProObject commProObject = paramz.Object;
                                BACnetProperty commProperty = CommProUtility.FindBACnetPropertyById(paramz.PropertyId, commProObject.Properties);
                                commProperty.CommissioningQualifiers.IsOverride = false;
                            }
                        }
                    }
                    if (UpdateObjectEvent != null) {
                        // The event carries the written object, which may differ from the current
                        // selected object if the selection changed while the write was in flight.
                        UpdateObjectEvent(this, new ObjectPropertyEventArgs(paramz.Object, paramz.PropertyId, paramz.WriteResult(), paramz.ValueAfterWrite, ObjectOperation.eObjectPropertyUpdated, status));
                    }
                }
            } else if (wea.ProcedureType == ProcedureType.WriteProperty) {
                // Reached when a write procedure ended in a status other than Completed. The
                // override flag is cleared unless the write was a relinquish, and the update event
                // always reports eError.
                WritePropertyProcedureParams paramz = wea.ProcedureParam as WritePropertyProcedureParams;
                if (paramz != null) {
                    BACnetProperty commProperty = CommProUtility.FindBACnetPropertyById(paramz.PropertyId, paramz.Object.Properties);
                    if (commProperty != null && !paramz.Relinquish) {
                        commProperty.CommissioningQualifiers.IsOverride = false;
                    }
                    if (UpdateObjectEvent != null) {
                        UpdateObjectEvent(this, new ObjectPropertyEventArgs(paramz.Object, paramz.PropertyId, paramz.WriteResult(), paramz.ValueAfterWrite, ObjectOperation.eObjectPropertyUpdated, OperationStatus.eError));
                    }
                }
            }
        }
        #endregion
    }
}
