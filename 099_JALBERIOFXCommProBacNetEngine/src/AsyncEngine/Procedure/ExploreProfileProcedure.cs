/*
 * Reads a controller's profile in two stages on a background worker. The first stage gets the
 * object identifiers from the device object's Object_List, and the second reads the name, plus
 * optional value and unit data, of every object in the controller's repository. The identifier
 * list is published through a data-received event, and the property stage works on whatever the
 * repository holds afterwards. Property reads first try one large ReadPropertyMultiple, fall back
 * to smaller requests when the device rejects that as too many requests, and finally read one
 * property at a time. Progress is split 25/75 between the stages, or 50/50 when the slow
 * object-list path runs.
 */
namespace JALBERIO.FXCommProBacNet.Engine.AsyncEngine.Procedure {
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Text.RegularExpressions;
    using JALBERIO.BACnet.Core;
    using JALBERIO.Utilities;
    using JALBERIO.Utilities.DesignByContract;
    using JALBERIO.Utilities.Tracer;
    using JALBERIO.FxCommProBACnet.Driver.BACnetServices;
    using JALBERIO.FxCommProBACnet.Driver;
    using JALBERIO.CommPro;
    using JALBERIO.FXCommProBacNet.Engine;
    using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
    using JALBERIO.FXCommProBacNet.Engine.ObjectModel.Controllers;
    using JALBERIO.FXCommProBacNet.Engine.Services;

    internal class ExploreProfileProcedure : ProgressReportProcedure {
        protected IObjectAccessService _objectAccessService;
        protected ExploreProfileProcedureParams _params;

        /// <summary>
        /// Objects per ReadPropertyMultiple batch in the Fx fallback. With P2P info on, each analog
        /// object adds three property requests, so a batch of eight analog objects carries 24.
        /// </summary>
        private const int kMaxNumRequestFxReadMultiple = 8;
        protected const int kReadSuccess = 0;
        /// <summary>
        /// Return code from ReadPropertyMultiple that leads to the batched or per-object fallback
        /// instead of an outright failure.
        /// </summary>
        private const int kErrorRejectTooManyRequest = -121;
        /// <summary>
        /// Share of the progress bar for each stage. The constructor sets 25 and 75, and the slow
        /// object-list path changes both to 50.
        /// </summary>
        protected int _objectListProgressReport = 1;
        protected int _objectsNameProgressReport = 1;

        public ExploreProfileProcedure(IObjectAccessService oService) {
            _objectAccessService = oService;

            _objectListProgressReport = 25;
            _objectsNameProgressReport = 75;
        }

        #region override ProgressReportProcedure
        public override bool Begin(BackgroundWorker worker, DoWorkEventArgs e) {
            // The base Begin result is the outcome when nothing below runs, for example when the
            // profile is already explored and no P2P data is wanted.
            bool done = base.Begin(worker, e);

            // The cast sits outside the try block, so an argument of another type throws out of
            // Begin.
            _params = (ExploreProfileProcedureParams)e.Argument;
            
            try {
                if (!worker.CancellationPending) {
                    _eDoWorkEventArgs.Cancel = false;

                    ProgressValue = 0.0f;

                    Controller c = (_params.Controller as Controller);
                    
                    int deviceId = c.DeviceId;

                    List<int> objectIdentifierList;
                    
                    // The identifier list is read only once per profile; a controller that is
                    // already explored goes straight to the property stage.
                    if (!_params.Controller.IsProfileExplored) {
                        objectIdentifierList = _retriveObjectIdentifierList(c, deviceId, ref done);
                        if (done == true) {
                            // Listeners receive the identifier list. The property stage below
                            // reads from the repository, not from this list.
                            _fireDataReceivedEvent(this, new ExploreOperationEventArgs(ProcedureType.ProfileExplore, objectIdentifierList));
                        } else {
                            // The object-list failure is recorded, but the property stage still
                            // runs if the repository has objects, and its result then replaces
                            // done.
                            _params.ExploreProfileReport = ExploreProfileReport.eErrorReadingObjectList;
                        }
                    }
                    
                    // begin properties readings
                    IObjectRepository objOwner = _params.Controller.Objects();
                    // Properties are read for a fresh profile, or read again for an explored one
                    // when P2P data is requested but not yet fetched.
                    if (!_params.Controller.IsProfileExplored || (_params.EnableP2Pinfos && !_params.Controller.IsP2PInfoAvailable)) {
                        // With an empty repository nothing is read, and done keeps the object-list
                        // result.
                        if (objOwner.Count() > 0) {
                            done = _retriveObjectsProperties(c, deviceId);
                            if (done == false) {
                                _params.ExploreProfileReport = ExploreProfileReport.eErrorReadingObjectNames;
                                // A partial property read is discarded by unloading the profile,
                                // so IsProfileExplored stays false and a later run starts over.
                                c.UnloadProfile();
                            } else {
                                Controller cntr = c;
                                // The flags are set only after a full property read. The P2P flag
                                // is set only when this run requested P2P data.
                                cntr.SetProfileExplored();
                                if (_params.EnableP2Pinfos == true) {
                                    cntr.SetP2PInfosAvailabe();
                                }
                            }
                        }
                    }
                }
            } catch (Exception exc) {
                LogTracer.WriteException("ExploreDeviceProfileProcedure", exc);
                
                Controller c = (_params.Controller as Controller);
                c.UnloadProfile();
                
                done = false;
            }           
            
            return done;
        }

        public override void Cancel() {
            _eDoWorkEventArgs.Cancel = true;
            
            // Default operation in Cancel does not reset the profile, added this lines to ensure profile is reset
            Controller controller = (_params.Controller as Controller);
            controller.UnloadProfile();

            LogTracer.WriteWarning("ExploreDeviceProfileProcedure::Cancel");
        }
        #endregion override ProgressReportProcedure

        protected virtual List<int> _retriveObjectIdentifierList(IController controller, int deviceId, ref bool done) {
            List<int> objIdList = new List<int>();
            done = false;

            // Uses the Object_List to construct the tree
            done = _retrieveFastObjectList(controller, ref objIdList);
            
            // Uses the Object_List_Length and Object_List in order to construct the tree
            if (!done) {
                // The slow path moves the progress split from 25/75 to 50/50 between the
                // object-list stage and the name stage.
                _objectListProgressReport = 50;
                _objectsNameProgressReport = 50;

                done = _retrieveSlowObjectList(controller, ref objIdList);
            }
         
            // The list is returned even when done is false, and in that case it may be partial.
            return objIdList;
        }

        protected virtual bool _retriveObjectsProperties(IController controller, int deviceId) {
            bool result = true;

            // Segmentation support decides whether multi-object reads are tried at all. Only
            // devices that can send segmented replies (SegmentedBoth or SegmentedTransmit) get
            // ReadPropertyMultiple; others go straight to single reads.
            eBACnetSegmentation segType = CommProConverter.ToBACnetSegmenation(controller.DeviceObject().SegmentationSupported.Value);
            IObjectRepository rep = _params.Controller.Objects();
            
            if (_params.EnableP2Pinfos == true) {
                result = true;
                IPropertyData reqCharacterstring = new PropertyData(controller.DeviceObject().BACnetObjectIdentifier(),
                                                                    (int)BACnetPropertyIdentifier.ProtocolServicesSupported);

                // With P2P info on, ProtocolServicesSupported of the device object is read first
                // and stored on it. If that read fails, result turns false and the procedure skips
                // to single reads, whose result then decides the outcome.
                int iRet = ReadPropertySingle.ReadProperty(_objectAccessService, controller, ref reqCharacterstring);
                if (iRet == kReadSuccess) {
                    controller.DeviceObject().SetData(reqCharacterstring.PropertyId, reqCharacterstring.Value);
                } else {
                    result = false;
                }
            }

            if (result == true) {
                if (segType == eBACnetSegmentation.SegmentedBoth || segType == eBACnetSegmentation.SegmentedTransmit) {
                    // On a too-many-requests rejection, Fx controllers fall back to batches of
                    // kMaxNumRequestFxReadMultiple objects. Other controllers fall back to one
                    // ReadPropertyMultiple per object.
                    if (controller is IFxController) {
                        result = _readFxMultiObjectProperty(controller, deviceId);
                    } else {
                        result = _readMultiObjectProperty(controller, deviceId);
                    }
                    
                    if (result == true) {
                        // On success the remaining stage share is added in one step.
                        _updateProgressBar(_objectsNameProgressReport, (object) ProcedureProgressState.eNoState);
                    }
                } else {
                    result = false;
                }
            }

            // Reached after a multi-read failure, for a non-segmenting device, or after a failed
            // P2P read. Every object is read again one property at a time, including objects that
            // a partial batch already filled.
            if (result == false) {
                // Reads single object properties single by single
                float updateIncrement = 1.0f;
                int reportProgressStep = 1;
                
                // Pacing: with at most _objectsNameProgressReport objects, each object adds the
                // integer quotient; for example, 10 objects and 75 give 75/10 = 7 per object. With
                // more objects, one unit is added every Count/75 objects; for example, 300 objects
                // step every 4.
                if (rep.Count() <= _objectsNameProgressReport && rep.Count() != 0) {
                    updateIncrement = (_objectsNameProgressReport / rep.Count());
                } else {
                    reportProgressStep = rep.Count() / _objectsNameProgressReport;
                }

                int progressCounter = 1; // with cancel pending the thread is too slow, a step created because of this
                for (int i = 0; i < rep.Count(); i++) {
                    ICommProObject commproObj = rep.Object(i);
                    result = _readSingleObjectProperty(commproObj, deviceId);
                    
                    // Stops at the first failed object or on cancel. The result is then false and
                    // Begin unloads the profile.
                    if (!result || _worker.CancellationPending) {
                        result = false;
                        break;
                    } else {
                        if (reportProgressStep == progressCounter) {
                            _updateProgressBar(updateIncrement, (object) ProcedureProgressState.eNoState);
                            progressCounter = 1;
                        } else {
                            progressCounter++;
                        }
                    }
                }
            }

            return result;
        }

        /// <summary>
        /// First tries all properties of all objects in one ReadPropertyMultiple. Only the
        /// too-many-requests rejection leads to batching; any other error returns false.
        /// </summary>
        protected bool _readFxMultiObjectProperty(IController controller, int deviceId) {
            bool result = false;
            IObjectRepository commProObjRep = controller.Objects();

            List<IPropertyData> allReqs = new List<IPropertyData>();
            for (int i = 0; i < commProObjRep.Count(); i++) {
                ICommProObject commProObj = commProObjRep.Object(i);
                List<IPropertyData> reqs = _makePropertyRequestList(commProObj);
                allReqs.AddRange(reqs);
            }

            int returnValue = _objectAccessService.ReadPropertyMultiple(deviceId, ref allReqs);
            if (returnValue == kReadSuccess) {
                _setPropertyValues(commProObjRep, allReqs);
                result = true;
            } else if (returnValue == kErrorRejectTooManyRequest) {
                // reading axblock per axblock, each axblock will read x points
                result = true;

                // each axBlock will read kMaxNumRequestFxReadMultiple points
                int axBlockPointsNumber = commProObjRep.Count() / kMaxNumRequestFxReadMultiple;

                // hangover points
                int pointsHangover = commProObjRep.Count() % kMaxNumRequestFxReadMultiple;

                // Worked split: 21 objects give 2 full batches of 8 (objects 0-7 and 8-15) and 5
                // leftover objects (16-20), which a final request reads.
                int i = 0;

                float updateIncrement = 1.0f;
                int reportProgressStep = 1;
                // Same pacing as the single-read path but counted in batches. With fewer than
                // eight objects there are no full batches, the step is 0, and only the final
                // leftover request runs.
                if (axBlockPointsNumber <= _objectsNameProgressReport && axBlockPointsNumber != 0) {
                    updateIncrement = (_objectsNameProgressReport / axBlockPointsNumber);
                } else {
                    reportProgressStep = axBlockPointsNumber / _objectsNameProgressReport;
                }

                int progressCounter = 1; // with cancel pending the thread is too slow, a step created because of this

                List<IPropertyData> axBlockReqs = new List<IPropertyData>();
                for (i = 0; i < axBlockPointsNumber; i++) {
                    axBlockReqs.Clear();

                    for (int j = 0; j < kMaxNumRequestFxReadMultiple; j++) {
                        // Index i * 8 + j walks the objects in repository order, so batch 1 covers
                        // objects 8 to 15.
                        ICommProObject commProObj = commProObjRep.Object(i * kMaxNumRequestFxReadMultiple + j);
                        List<IPropertyData> reqs = _makePropertyRequestList(commProObj);
                        axBlockReqs.AddRange(reqs);
                    }

                    returnValue = _objectAccessService.ReadPropertyMultiple(deviceId, ref axBlockReqs);
                    if (returnValue == kReadSuccess) {
                        _setPropertyValues(commProObjRep, axBlockReqs);
                    } else {
                        // A failed batch ends the loop. Values from earlier batches stay stored,
                        // and the caller falls back to single reads.
                        result = false;
                        break;
                    }
                                        
                    // Thread Cancel management
                    if (!result || _worker.CancellationPending) {
                        result = false;
                        break;
                    } else {
                        if (reportProgressStep == progressCounter) {
                            _updateProgressBar(updateIncrement, (object) ProcedureProgressState.eNoState);
                            progressCounter = 1;
                        } else {
                            progressCounter++;
                        }
                    }
                }
                
                // hold over
                if (result && !_worker.CancellationPending) {
                    // Full batches plus the remainder must account for every object. That holds
                    // here because this branch runs only when the loop finished without failure or
                    // cancel.
                    Check.Ensure(((i * kMaxNumRequestFxReadMultiple + pointsHangover) == commProObjRep.Count()));

                    axBlockReqs.Clear();
                    // Reads the objects from i * 8 to the end, which are the pointsHangover
                    // leftover objects.
                    for (int j = i * kMaxNumRequestFxReadMultiple; j < commProObjRep.Count(); j++) {
                        ICommProObject commProObj = commProObjRep.Object(j);
                        List<IPropertyData> reqs = _makePropertyRequestList(commProObj);
                        axBlockReqs.AddRange(reqs);
                    }

                    returnValue = _objectAccessService.ReadPropertyMultiple(deviceId, ref axBlockReqs);
                    if (returnValue == kReadSuccess) {
                        _setPropertyValues(commProObjRep, axBlockReqs);
                        result = true;
                    } else {
                        result = false;
                    }

                    // One more progress increment for the leftover request, whatever its outcome.
                    _updateProgressBar(updateIncrement, (object)ProcedureProgressState.eNoState);
                }                               
            }

            return result;
        }


        /// <summary>
        /// Same first attempt as the Fx variant. On the too-many-requests rejection, each object's
        /// properties go in their own ReadPropertyMultiple.
        /// </summary>
        protected bool _readMultiObjectProperty(IController controller, int deviceId) {
            bool result = false;
            IObjectRepository commProObjRep = controller.Objects();

            List<IPropertyData> allReqs = new List<IPropertyData>();
            for (int i = 0; i < commProObjRep.Count(); i++) {
                ICommProObject commProObj = commProObjRep.Object(i);
                List<IPropertyData> reqs = _makePropertyRequestList(commProObj);
                allReqs.AddRange(reqs);
            }

            int returnValue = _objectAccessService.ReadPropertyMultiple(deviceId, ref allReqs);
            if (returnValue == kReadSuccess) {
                _setPropertyValues(commProObjRep, allReqs);
                result = true;
            } else if (returnValue == kErrorRejectTooManyRequest) {
                // reading each object single by single
                float updateIncrement = 1.0f;
                int reportProgressStep = 1;
                if (commProObjRep.Count() <= _objectsNameProgressReport && commProObjRep.Count() != 0) {
                    updateIncrement = (_objectsNameProgressReport / commProObjRep.Count());
                } else {
                    reportProgressStep = commProObjRep.Count() / _objectsNameProgressReport;
                }

                int progressCounter = 1; // with cancel pending the thread is too slow, a step created because of this
                result = true;
                for (int i = 0; i < commProObjRep.Count(); i++) {
                    ICommProObject commProObj = commProObjRep.Object(i);
                    List<IPropertyData> reqs = _makePropertyRequestList(commProObj);

                    // One request per object; for example, with P2P info an AI object sends
                    // ObjectName, PresentValue and Units together.
                    returnValue = _objectAccessService.ReadPropertyMultiple(deviceId, ref reqs);
                    if (returnValue == kReadSuccess) {
                        _setPropertyValues(commProObjRep, reqs);
                    } else {
                        result = false;
                        break;
                    }

                    // Thread Cancel management
                    if (!result || _worker.CancellationPending) {
                        result = false;
                        break;
                    } else {
                        if (reportProgressStep == progressCounter) {
                            _updateProgressBar(updateIncrement, (object) ProcedureProgressState.eNoState);
                            progressCounter = 1;
                        } else {
                            progressCounter++;
                        }
                    }
                }
            }

            return result;
        }

        /// <summary>
        /// Reads the object's requested properties one at a time through its owner controller and
        /// stores each value directly on the object. The first failure ends the loop with false,
        /// and values read before it stay set.
        /// </summary>
        protected bool _readSingleObjectProperty(ICommProObject commProObj, int deviceId) {
            bool result = false;
            List<IPropertyData> reqs = _makePropertyRequestList(commProObj);

            result = true;
            for (int j = 0; j < reqs.Count; j++) {
                IPropertyData req = reqs[j];

                int iRet = ReadPropertySingle.ReadProperty(_objectAccessService, commProObj.Owner, ref req);
                if (iRet == kReadSuccess) {
                    commProObj.SetData(req.PropertyId, req.Value);
                } else {
                    result = false;
                    break;
                }
            }

            return result;
        }

        // Read the entire object_list in an array
        protected bool _retrieveFastObjectList(IController controller, ref List<int> objectIdentifierList) {
            bool done = false;

            // The whole Object_List comes back as one comma-separated string of identifiers, and
            // each token is parsed with Convert.ToInt32. A token that does not parse throws to
            // Begin's handler.
            int propertyId = controller.DeviceObject().ObjectList.BACnetPropertyIdentifier;
            IPropertyData reqInstInterval = new PropertyData(controller.DeviceObject().BACnetObjectIdentifier(), propertyId);
            int ret = _objectAccessService.ReadProperty(controller.DeviceId, ref reqInstInterval);
            if (ret == kReadSuccess) {
                string[] token = Regex.Split(reqInstInterval.Value, ",");

                float updateIncrement = 1.0f;
                int reportProgressStep = 1;
                // Example: 100 identifiers with a share of 25 add one unit every 4 identifiers,
                // while 10 identifiers add 25/10 = 2 per identifier.
                if (token.Length <= _objectListProgressReport) {
                    updateIncrement = (_objectListProgressReport / token.Length);
                } else {
                    reportProgressStep = token.Length / _objectListProgressReport;
                }

                int progressCounter = 1; // with cancel pending the thread is too slow, a step created because of this

                foreach (string tok in token) {
                    if (progressCounter == reportProgressStep) {
                        _updateProgressBar(updateIncrement, (object)ProcedureProgressState.eNoState);
                        progressCounter = 1;
                    } else {
                        progressCounter++;
                    }

                    objectIdentifierList.Add(Convert.ToInt32(tok));
                }

                done = true;
            }
            else if (ret == 30 || ret == 52) {
                // Return codes 30 or 52 mark the controller offline. The caller still tries the
                // slow path afterwards.
                _changeControllerNetworkStatus(controller);
            }

            return done;
        }

        protected bool _retrieveSlowObjectList(IController controller, ref List<int> objectIdentifierList) {
            bool done = false;

            int propertyId = controller.DeviceObject().ObjectList.BACnetPropertyIdentifier;
            // property array index 0 will include the size of array
            IPropertyData reqInstInterval = new PropertyData(controller.DeviceObject().BACnetObjectIdentifier(), propertyId); 
            reqInstInterval.ArrayIndex = 0;

            int ret = ReadPropertySingle.ReadProperty(_objectAccessService, controller, ref reqInstInterval);
            if (ret == kReadSuccess) {
                // Elements are then read one at a time at indexes 1 to size, since BACnet arrays
                // number their elements from 1.
                int size = Convert.ToInt32(reqInstInterval.Value);

                float updateIncrement = 1.0f;
                int reportProgressStep = 1;
                if (size <= _objectListProgressReport) {
                    updateIncrement = (_objectListProgressReport / size);
                } else {
                    reportProgressStep = size / _objectListProgressReport;
                }

                // only one component from the object list
                int progressCounter = 1; // with cancel pending the thread is too slow, a step created because of this
                for (int i = 1; i <= size; i++) {
                    reqInstInterval.ArrayIndex = i;
                    ret = ReadPropertySingle.ReadProperty(_objectAccessService, controller, ref reqInstInterval);
                    if (ret == kReadSuccess) {
                        // Cancel is checked only after a successful read. Breaking here leaves the
                        // list short, so done stays false.
                        if (_worker.CancellationPending) {
                            break;
                        }

                        objectIdentifierList.Add(Convert.ToInt32(reqInstInterval.Value));

                        if (progressCounter == reportProgressStep) {
                            _updateProgressBar( updateIncrement, (object)ProcedureProgressState.eNoState);
                            progressCounter = 1;
                        } else {
                            progressCounter++;
                        }
                    } else {
                        // A failed element read stops the loop, and ret keeps that code for the
                        // offline check below.
                        break;
                    }
                }

                // Success needs every element; for example, size 40 needs 40 collected
                // identifiers.
                if (objectIdentifierList.Count == size) {
                    done = true;
                }
            }

            // Unlike the fast path, this checks the last return code whether or not the length
            // read succeeded.
            if (ret == 30 || ret == 52) {
                _changeControllerNetworkStatus(controller);
            }

            return done;
        }

        protected void _changeControllerNetworkStatus(IController icontroller) {
            // Network status is set through the concrete Controller class, so Check.Ensure asserts
            // that type before the cast.
            Check.Ensure(icontroller is JALBERIO.FXCommProBacNet.Engine.ObjectModel.Controllers.Controller);
            
            JALBERIO.FXCommProBacNet.Engine.ObjectModel.Controllers.Controller controller = 
                icontroller as JALBERIO.FXCommProBacNet.Engine.ObjectModel.Controllers.Controller;
            
            controller.SetNetworkStatus(NetworkStatus.Offline);
        }

        // Internal methods
        protected void _setPropertyValues(IObjectRepository rep, List<IPropertyData> readDataList) {
            // Each result is matched to its object by ObjectId, so one batch can mix requests for
            // many objects. Results whose id is not in the repository are ignored.
            foreach (IPropertyData req in readDataList) {
                ICommProObject foundObj = rep.GetObjectById(req.ObjectId);
                if (foundObj != null) {
                    foundObj.SetData(req.PropertyId, req.Value);
                }                
            }
        }

        /// <summary>
        /// ObjectName is always requested, and the P2P branch adds type-specific properties.
        /// </summary>
        protected List<IPropertyData> _makePropertyRequestList(ICommProObject commProObj) {
            List<IPropertyData> reqs = new List<IPropertyData>();

            // adding object name request
            PropertyData nameReq = new PropertyData(commProObj.BACnetObjectIdentifier(), (int)BACnetPropertyIdentifier.ObjectName);
            reqs.Add(nameReq);

            // If we have to retrieve effective enable/override info
            if (_params.EnableP2Pinfos == true) {
                // Requests per object with P2P on: analog types 3, binary types 2, multi-state
                // value 3, and any other type only the name.
                switch (commProObj.Type()) {
                    case eBACnetObjectTypes.AI: 
                    case eBACnetObjectTypes.AO: 
                    case eBACnetObjectTypes.AV: {
                        reqs.Add(new PropertyData(commProObj.BACnetObjectIdentifier(), (int)BACnetPropertyIdentifier.PresentValue));
                        reqs.Add(new PropertyData(commProObj.BACnetObjectIdentifier(), (int)BACnetPropertyIdentifier.Units));
                        break;
                    }

                    case eBACnetObjectTypes.BI: 
                    case eBACnetObjectTypes.BO: 
                    case eBACnetObjectTypes.BV: {
                        reqs.Add(new PropertyData(commProObj.BACnetObjectIdentifier(), (int)BACnetPropertyIdentifier.PresentValue));
                        break;
                    }

                    case eBACnetObjectTypes.MSV: {
                        reqs.Add(new PropertyData(commProObj.BACnetObjectIdentifier(), (int)BACnetPropertyIdentifier.PresentValue));
                        reqs.Add(new PropertyData(commProObj.BACnetObjectIdentifier(), (int)BACnetPropertyIdentifier.NumberOfStates));
                        break;
                    }

                    default: break;
                }
            }
            return reqs;
        }
    }
}
