/*
 * Extends the generic profile exploration with a pass that fetches proprietary data for calendar
 * and schedule objects after the base exploration has succeeded. Begin runs the base procedure
 * first, so the object repository is already filled when this pass starts. It then walks the
 * calendars and schedules, fetches the referenced data blocks for each one over a private
 * transfer, and wraps each block in an FxCustomItem attached to that point. For schedules it also
 * reads a proprietary type property, so that alternate schedulers receive a reference item. If the
 * custom pass fails, eErrorReadingFxCustomPoints is set, and an exception unloads the profile.
 */
namespace JALBERIO.FXCommProBacNet.Engine.AsyncEngine.Procedure {
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using JALBERIO.BACnet.Core;
    using JALBERIO.Utilities;
    using JALBERIO.Utilities.DesignByContract;
    using JALBERIO.Utilities.Tracer;
    using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
    using JALBERIO.FXCommProBacNet.Engine.ObjectModel.Controllers;
    using JALBERIO.FXCommProBacNet.Engine.Services;
    using JALBERIO.FXCommProBacNet.Engine.Services.FxJoBProtocol;
    using JALBERIO.FxCommProBACnet.Driver.BACnetServices;
    using JALBERIO.FXCommProBacNet.Engine.ObjectModel.Objects;
    using JALBERIO.FXCommProBacNet.Engine.ObjectModel.Maker;

    internal class ExploreFxProfileProcedure : ExploreProfileProcedure {
        /// <summary>
        /// Proprietary property identifier read from each schedule to learn its scheduler type;
        /// _getFxScheduleType decodes its value.
        /// </summary>
        private const int kPropFxScheduleType = 9102;

        private IRemoteDeviceManagementService _remoteDeviceService;

        protected int _FxCustomPointsProgressReport = 1;

        
        public ExploreFxProfileProcedure( IObjectAccessService oService, IRemoteDeviceManagementService remoteDeviceService)
            :base(oService) {
            _remoteDeviceService = remoteDeviceService;
        }

        public override bool Begin(BackgroundWorker worker, DoWorkEventArgs e) {
            bool done = false;
            try {
                // The base pass fills and names the object repository. Custom points are fetched
                // only when it returned true, so a failed base read keeps its own report code.
                done = base.Begin(worker, e);

                if (done) {
                    done &= _retrieveFxcustomPoint(_params.Controller);
                    
                    if (done == false) {
                        _params.ExploreProfileReport = ExploreProfileReport.eErrorReadingFxCustomPoints;
                    }
                }

            } catch (Exception exc) {
                LogTracer.WriteException("ExploreDeviceProfileProcedure", exc);

                // An exception in either pass unloads the controller's profile so that a later
                // exploration starts over. No report code is set here.
                Controller c = (_params.Controller as Controller);
                c.UnloadProfile();

                done = false;
            }

            return done;
        }

        protected virtual bool _retrieveFxcustomPoint(IController controller) {
            bool result = true;

            // The &= on a bool evaluates both operands, so schedules are still read after the
            // calendar pass fails. The result is true only if both passes succeeded.
            result = _retrieveFxCalendarData(controller);
            result &= _retrieveFxScheduleData(controller);

            return result;
        }

        protected virtual bool _retrieveFxCalendarData(IController controller) {
            bool result = true;

            try {
                // Calendars come from the repository that the base pass built, and each one is
                // used through IFxCustomPoint.
                List<ICommProObject> retrievedCalendars = controller.Objects().GetObjectsByType(eBACnetObjectTypes.Calendar);

                IFxCustomPoint pt;
                List<byte[]> resultData;
                byte[] data;
                FxCustomItem item;

                foreach (var calendar in retrievedCalendars) {
                    // Checked before each device request, so a cancel ends the pass with false.
                    // Items already added stay on their points.
                    if (_worker.CancellationPending) {
                        result = false;
                        break;
                    }

                    pt = calendar as IFxCustomPoint;

                    resultData = null;
                    // resultData is cleared first, so a call that leaves it null counts as no data
                    // and the calendar is skipped. For calendars only the first returned block is
                    // used.
                    PrivateTransfertWrapper.RetrieveCpsReference(controller.DeviceId, pt.BACnetObjectIdentifier(), out resultData);

                    if (resultData != null && resultData.Count > 0) {
                        data = resultData[0];
                        item = new FxCustomItem(data, pt);
                        
                        if (item != null) {
                            pt.FxCustomItems().Add(item);
                        }
                    } 
                }
            }
            catch (Exception exc) {
                LogTracer.WriteException("_retrieveFxCalendarData " + exc.Message, exc);
                result = false;
            }

            return result;
        }

        protected virtual bool _retrieveFxScheduleData(IController controller) {
            bool result = true;

            try {
                List<ICommProObject> schedules = controller.Objects().GetObjectsByType(eBACnetObjectTypes.Schedule);

                IFxCustomPoint pt;
                List<byte[]> resultData;
                byte[] data;
                FxCustomItem item;

                foreach (var schedule in schedules) {
                    if (_worker.CancellationPending) {
                        result = false;
                        break;
                    }

                    pt = schedule as IFxCustomPoint;

                    resultData = null;
                    // A schedule yields up to two items: the first block is built according to the
                    // scheduler type read below, and the second becomes a plain item. Any further
                    // blocks are ignored.
                    PrivateTransfertWrapper.RetrieveCpsReference(controller.DeviceId, pt.BACnetObjectIdentifier(), out resultData);

                    data = null;
                    item = null;
                    if (resultData != null && resultData.Count > 0) {
                        data = resultData[0];

                        // Default used when the type property holds a value outside the four known
                        // codes.
                        FxScheduleType scheduleType = FxScheduleType.eOnOff_Scheduler;
                        
                        // If the type read fails, the schedule still gets a plain item and the
                        // pass does not fail.
                        bool done = _getFxScheduleType(pt, ref scheduleType);
                        if (done == true) {
                            if (scheduleType == FxScheduleType.eOnOff_Alternate_Scheduler ||
                                scheduleType == FxScheduleType.eWeekly_Alternate_Scheduler) {
                                // Alternate schedulers get a reference item from FxItemMaker,
                                // built with an empty name, which is passed into the custom item
                                // together with the data.
                                JALBERIO.Common.Items.IItem refItem = FxItemMaker.Instance().MakeScheduleItem(scheduleType, string.Empty);
                                item = new FxCustomItem(data, refItem, pt);
                            } else {
                                item = new FxCustomItem(data, pt);
                            }
                        } else {
                            item = new FxCustomItem(data, pt);
                        }

                        if (item != null) {
                            pt.FxCustomItems().Add(item);
                        }

                        if (resultData.Count > 1) {
                            data = resultData[1];
                            item = new FxCustomItem(data, pt);

                            if (item != null) {
                                pt.FxCustomItems().Add(item);
                            }
                        }
                    }
                }
            }
            catch (Exception exc) {
                LogTracer.WriteException("_retrieveFxCalendarData " + exc.Message, exc);
                result = false;
            }

            return result;
        }

        private bool _getFxScheduleType(ICommProObject obj, ref FxScheduleType type) {
            // Precondition: only schedule objects are asked for this type property.
            Check.Require(obj.Type() == eBACnetObjectTypes.Schedule);

            bool result = false;

            try {
                IPropertyData reqInterwork = new PropertyData(obj.BACnetObjectIdentifier(), kPropFxScheduleType);


                // The read goes through the owner controller's device id. Any code other than
                // kReadSuccess returns false and leaves type untouched.
                int retCode = _objectAccessService.ReadProperty(obj.Owner.DeviceId, ref reqInterwork);
                if (retCode == kReadSuccess) {
                    result = true;
                    
                    // Decoding: 0 is on/off, 1 is on/off alternate, 0x10 is weekly and 0x11 is
                    // weekly alternate. Any other number still returns true with type unchanged;
                    // for example, 5 keeps the caller's eOnOff_Scheduler. A non-numeric value
                    // throws and is caught as false.
                    if (Convert.ToUInt16(reqInterwork.Value) == 0) {
                        type = FxScheduleType.eOnOff_Scheduler;
                    } else if (Convert.ToUInt16(reqInterwork.Value) == 1) {
                        type = FxScheduleType.eOnOff_Alternate_Scheduler;
                    } else if (Convert.ToUInt16(reqInterwork.Value) == 0x10) {
                        type = FxScheduleType.eWeekly_Scheduler;
                    } else if (Convert.ToUInt16(reqInterwork.Value) == 0x11) {
                        type = FxScheduleType.eWeekly_Alternate_Scheduler;
                    }
                }
            }
            catch (Exception exc) {
                LogTracer.WriteException("_isOnOffAlternateSchedule", exc);
                result = false;
            }


            return result;
        }
    }
}
