/*
 * Reads the present value and a few related properties of each unexplored point on online,
 * profile-explored controllers, and records which controllers succeed. Begin walks the controller
 * list from the ReadP2PInfosProcedureParams in DoWorkEventArgs.Argument and skips controllers
 * already in the P2PManager's explored list. For each remaining controller it calls
 * _retrieveP2PControllerInfo, which tries one ReadPropertyMultiple request per point and falls
 * back to per-property reads when that pass returns false. Only object types registered through
 * BindingRules are read, so BindingRules must run before Begin. Read codes 30 and 52 mark the
 * controller Offline, and cancellation empties the explored list.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;

using JALBERIO.FxCommProBACnet.Driver.BACnetServices;

using JALBERIO.BACnet.Core;

using JALBERIO.FXCommProBacNet.Engine;
using JALBERIO.Utilities.Tracer;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;


using JALBERIO.FXCommProBacNet.Engine.ObjectModel.Controllers;

namespace JALBERIO.FXCommProBacNet.Engine.AsyncEngine.Procedure
{
    /// <summary>
    /// Procedure to read the peer-to-peer point information of the explored online controllers
    /// </summary>
    class ReadP2PInfosProcedure : ProgressReportProcedure
    {
        #region Protected variables
        /// <summary>
        /// Used for both the multiple-property requests of the fast pass and, through
        /// ReadPropertySingle, the single reads of the slow pass; set only by the constructor.
        /// </summary>
        protected IObjectAccessService _objectAccessService;
        protected ReadP2PInfosProcedureParams _params;
        protected int _infoProgressReport = 100;
        #endregion

        /// <summary>
        /// Object types whose points may be read; an object whose type is missing here is skipped
        /// by both passes, so an empty list means nothing is read and no controller is recorded as
        /// explored.
        /// </summary>
        private List<eBACnetObjectTypes> _supportedInfo;


        public ReadP2PInfosProcedure(IObjectAccessService oService)
        {
            _objectAccessService = oService;
            _infoProgressReport = 100;
            _supportedInfo = new List<eBACnetObjectTypes>();
        }

        /// <summary>
        /// Only the dictionary keys are used; the property lists are ignored, because each pass
        /// hard-codes the properties it reads per type. Repeated calls append again, and duplicates
        /// are harmless because the list is only queried with Contains.
        /// </summary>
        public void BindingRules(Dictionary<eBACnetObjectTypes, List<eBACnetPropertyIdentifier>> rules)
        {
            foreach (eBACnetObjectTypes type in rules.Keys)
            {
                _supportedInfo.Add(type);
            }
        }

        /// <summary>
        /// Load Controller Objects
        /// </summary>
        /// <param name="worker"></param>
        /// <param name="e"></param>
        /// <returns></returns>
        public override bool Begin(BackgroundWorker worker, DoWorkEventArgs e)
        {
            // When cancellation is already pending, the loop is skipped and this base result is
            // what Begin returns.
            bool resF = base.Begin(worker, e);

            // The argument must be a ReadP2PInfosProcedureParams, or the cast throws
            // InvalidCastException.
            _params = (ReadP2PInfosProcedureParams)e.Argument;
            
            if (!worker.CancellationPending)
            {
                _eDoWorkEventArgs.Cancel = false;
                this.ProgressValue = 0;
                
                List<IController> controllers = _params.ControllersList;
                foreach (IController icontroller in controllers)
                {
                    // A controller must be both profile-explored and Online to be read; any other
                    // controller is passed over without being recorded.
                    if (icontroller.IsProfileExplored)
                    {
                        if (icontroller.NetworkStatus == NetworkStatus.Online)
                        {
                            // Matching on DeviceId plus MacAddress keeps a controller that is
                            // already in the shared explored list from being read or added a
                            // second time across runs.
                            if (!_Contains(icontroller))
                            {
                                // A controller is recorded as explored only when its fast or slow
                                // pass returns true.
                                resF = _retrieveP2PControllerInfo(icontroller);
                                if (resF == true)
                                {
                                    _params.P2PManager.P2PExploredControllers.Add(icontroller);
                                }
                                // Cancellation is checked between controllers here and between
                                // points inside each pass, so a stop request ends the current
                                // controller at its next point.
                                if (_worker.CancellationPending == true)
                                {
                                    break;
                                }
                            }
                        }
                    }
                }
                if (_worker.CancellationPending == true)
                {
                    // This clears the entire shared list, including controllers added by earlier
                    // runs, not only those added in this call.
                    _params.P2PManager.P2PExploredControllers.Clear();
                }
                // Once the loop has run, Begin reports true whatever the per-controller results
                // were; individual outcomes show only in the explored list.
                resF = true;

            }
            return resF;
        }

        public override void Cancel()
        {
            _eDoWorkEventArgs.Cancel = true;
            LogTracer.WriteWarning("ReadP2PInfosProcedure::Cancel");
        }

        /// <summary>
        /// Scans the whole explored list and returns true if any entry has both the same DeviceId
        /// and the same MacAddress.
        /// </summary>
        bool _Contains(IController controller)
        {
            bool result = false;
            foreach (IController item in _params.P2PManager.P2PExploredControllers)
            {
                if (item.DeviceId == controller.DeviceId && item.MacAddress == controller.MacAddress)
                {
                    result = true;
                }
            }

            return result;
        }

        /// <summary>
        /// The slow pass runs only when the fast pass returns false. That includes the case where
        /// the fast pass found no supported, unexplored point, since both passes then keep their
        /// initial false.
        /// </summary>
        protected virtual bool _retrieveP2PControllerInfo(IController controller)
        {
            bool result = false;


            result = this._retrieveFastP2PControllerInfo(controller);
            if (result == false)
            {
                result = this._retrieveSlowP2PControllerInfo(controller);
            }


            return result;

        }

        /// <summary>
        /// Reads each property with its own ReadPropertySingle call, which picks the slave or the
        /// standard route for the controller. AI, AO and AV points get PresentValue then Units, MSV
        /// points get PresentValue then NumberOfStates, and any other supported type gets
        /// PresentValue only.
        /// </summary>
        protected bool _retrieveSlowP2PControllerInfo(IController controller)
        {
            bool result = false;


            IObjectRepository objects = controller.Objects();
            int count = 0;
            // Sums the points of the seven typed lists only to scale progress; the loop below
            // still visits every object in the repository.
            count += objects.GetObjectsByType(eBACnetObjectTypes.AI).Count;
            count += objects.GetObjectsByType(eBACnetObjectTypes.AO).Count;
            count += objects.GetObjectsByType(eBACnetObjectTypes.AV).Count;
            count += objects.GetObjectsByType(eBACnetObjectTypes.BI).Count;
            count += objects.GetObjectsByType(eBACnetObjectTypes.BO).Count;
            count += objects.GetObjectsByType(eBACnetObjectTypes.BV).Count;
            count += objects.GetObjectsByType(eBACnetObjectTypes.MSV).Count;

            float p = 0;
            int count2 = 1;
            int c = 1;
            // Progress scaling: 40 points gives p = 100 / 40 = 2 by integer division, reported on
            // every object. 250 points gives count2 = 2 with p left at 0, reported on every second
            // object. 0 points gives count2 = 0, which c never equals, so nothing is reported.
            if (count > 0 && count <= 100)
            {
                p = 100 / count;
            }
            else
            {
                count2 = count / 100;
            }

            bool bAnyReadFailed = false;
            for (int iCnt = 0; iCnt < objects.Count(); iCnt++)
            {
                if (_worker.CancellationPending == true)
                {
                    break;
                }
                ICommProObject item = objects.Object(iCnt);
                bool bExploreInfoRes = _supportedInfo.Contains(item.Type());
                // Points already explored are skipped but still advance the progress counter
                // below.
                if (item.IsExplored == false)
                {
                    if (bExploreInfoRes)
                    {
                        int resReadPS = 0;

                        IPropertyData oPdata = new PropertyData(item.BACnetObjectIdentifier(), (int)eBACnetPropertyIdentifier.PresentValue);
                        resReadPS = ReadPropertySingle.ReadProperty(_objectAccessService, controller, ref oPdata);
                        if (resReadPS == 0)
                        {
                            item.SetData(oPdata.PropertyId, oPdata.Value);
                        }
                        // Each later read reassigns resReadPS, so for AI, AO, AV and MSV points
                        // the failure check and the status switch look only at the code of the
                        // second read.
                        if (item.Type() == eBACnetObjectTypes.AI || item.Type() == eBACnetObjectTypes.AV || item.Type() == eBACnetObjectTypes.AO)
                        {
                            oPdata = null;
                            oPdata = new PropertyData(item.BACnetObjectIdentifier(), (int)eBACnetPropertyIdentifier.Units);
                            resReadPS = ReadPropertySingle.ReadProperty(_objectAccessService, controller, ref oPdata);
                            if (resReadPS == 0)
                            {
                                item.SetData(oPdata.PropertyId, oPdata.Value);
                            }
                        }

                        if (item.Type() == eBACnetObjectTypes.MSV)
                        {
                            oPdata = null;
                            oPdata = new PropertyData(item.BACnetObjectIdentifier(), (int)eBACnetPropertyIdentifier.NumberOfStates);
                            resReadPS = ReadPropertySingle.ReadProperty(_objectAccessService, controller, ref oPdata);

                            if (resReadPS == 0)
                            {
                                item.SetData(oPdata.PropertyId, oPdata.Value);
                            }
                        }


                        // A failed point read makes the whole result false, even when later
                        // points succeed.
                        if (resReadPS != 0)
                        {
                            bAnyReadFailed = true;
                        }
                        // bAnyReadFailed never resets, so result stays true only while every point
                        // read so far succeeded. With no readable point, result keeps its initial
                        // false.
                        result = !bAnyReadFailed;
                        switch (resReadPS)
                        {
                            case 0:
                                break;
                            // Either code sets the controller Offline, but the loop goes on to the
                            // remaining points.
                            case 30:
                            case 52:
                                this._changeControllerNetworkStatus(controller);
                                break;
                            default:
                                break;
                        }
                    }
                }
                // c counts objects since the last report; a report fires when c reaches count2 and
                // c then restarts at 1.
                if (count2 == c)
                {
                    this._updateProgressBar(p, ProcedureProgressState.eNoState);
                    c = 1;
                }
                else
                {
                    c = c + 1;
                }
            }


            return result;
        }

        /// <summary>
        /// Sends one ReadPropertyMultiple request per point, addressed by the controller's
        /// DeviceId, and applies every returned value only when the whole request returns 0.
        /// Progress, cancellation, the sticky failure flag and the Offline codes work as in the
        /// slow pass.
        /// </summary>
        protected bool _retrieveFastP2PControllerInfo(IController controller)
        {
            bool result = false;


            IObjectRepository objects = controller.Objects();
            int count = 0;
            count += objects.GetObjectsByType(eBACnetObjectTypes.AI).Count;
            count += objects.GetObjectsByType(eBACnetObjectTypes.AO).Count;
            count += objects.GetObjectsByType(eBACnetObjectTypes.AV).Count;
            count += objects.GetObjectsByType(eBACnetObjectTypes.BI).Count;
            count += objects.GetObjectsByType(eBACnetObjectTypes.BO).Count;
            count += objects.GetObjectsByType(eBACnetObjectTypes.BV).Count;
            count += objects.GetObjectsByType(eBACnetObjectTypes.MSV).Count;

            float p = 0;
            int count2 = 1;
            int c = 1;
            if (count > 0 && count <= 100)
            {
                p = 100 / count;
            }
            else
            {
                count2 = count / 100;
            }

            bool bAnyReadFailed = false;
            for (int iCnt = 0; iCnt < objects.Count(); iCnt++)
                {
                    if (_worker.CancellationPending == true)
                    {
                        break;
                    }
                    ICommProObject item = objects.Object(iCnt);
                    bool bExploreInfoRes = _supportedInfo.Contains(item.Type());
                    if (item.IsExplored == false)
                    {
                        if (bExploreInfoRes == true)
                        {
                            int resReadPS = 0;
                            // A supported type outside these seven cases sends no request and
                            // leaves resReadPS at 0, which counts as a success for that point.
                            switch (item.Type())
                            {
                                case eBACnetObjectTypes.AI:
                                case eBACnetObjectTypes.AO:
                                case eBACnetObjectTypes.AV:
                                    {

                                        List<IPropertyData> ciTable = new List<IPropertyData>();
                                        ciTable.Add(new PropertyData(item.BACnetObjectIdentifier(), (int)eBACnetPropertyIdentifier.PresentValue));
                                        ciTable.Add(new PropertyData(item.BACnetObjectIdentifier(), (int)eBACnetPropertyIdentifier.Units));
                                        // The list is passed by ref, so the values are read from
                                        // whatever list the service leaves in ciTable.
                                        resReadPS = _objectAccessService.ReadPropertyMultiple(controller.DeviceId, ref ciTable);
                                        if (resReadPS == 0)
                                        {
                                            foreach (IPropertyData data in ciTable)
                                            {
                                                item.SetData(data.PropertyId, data.Value);
                                            }
                                        }
                                        break;
                                    }
                                case eBACnetObjectTypes.BI:
                                case eBACnetObjectTypes.BO:
                                case eBACnetObjectTypes.BV:
                                    {
                                        List<IPropertyData> ciTable = new List<IPropertyData>();
                                        ciTable.Add(new PropertyData(item.BACnetObjectIdentifier(), (int)eBACnetPropertyIdentifier.PresentValue));

                                        resReadPS = _objectAccessService.ReadPropertyMultiple(controller.DeviceId, ref ciTable);
                                        if (resReadPS == 0)
                                        {
                                            foreach (IPropertyData data in ciTable)
                                            {
                                                item.SetData(data.PropertyId, data.Value);
                                            }
                                        }
                                        break;
                                    }
                                case eBACnetObjectTypes.MSV:
                                    {
                                        List<IPropertyData> ciTable = new List<IPropertyData>();
                                        ciTable.Add(new PropertyData(item.BACnetObjectIdentifier(), (int)eBACnetPropertyIdentifier.PresentValue));
                                        ciTable.Add(new PropertyData(item.BACnetObjectIdentifier(), (int)eBACnetPropertyIdentifier.NumberOfStates));

                                        resReadPS = _objectAccessService.ReadPropertyMultiple(controller.DeviceId, ref ciTable);
                                        if (resReadPS == 0)
                                        {
                                            foreach (IPropertyData data in ciTable)
                                            {
                                                item.SetData(data.PropertyId, data.Value);
                                            }
                                        }
                                        break;
                                    }
                            }

                            if (resReadPS != 0)
                            {
                                bAnyReadFailed = true;
                            }
                            result = !bAnyReadFailed;
                            switch (resReadPS)
                            {
                                case 0:
                                    break;
                                case 30:
                                case 52:
                                    this._changeControllerNetworkStatus(controller);
                                    break;
                                default:
                                    break;
                            }
                        }
                    }
                    if (count2 == c)
                    {
                        this._updateProgressBar(p, ProcedureProgressState.eNoState);
                        c = 1;
                    }
                    else
                    {
                        c = c + 1;
                    }
                }
            

            return result;
        }

        /// <summary>
        /// Used when a read returns code 30 or 52.
        /// </summary>
        protected void _changeControllerNetworkStatus(IController icontroller)
        {
            // Only the concrete Controller class exposes SetNetworkStatus, so the check must pass
            // before the cast. Any other IController implementation fails the check.
            JALBERIO.Utilities.DesignByContract.Check.Ensure(icontroller is Controller);
            Controller controller = (Controller)icontroller;
            controller.SetNetworkStatus(NetworkStatus.Offline);
        }

    }
}
