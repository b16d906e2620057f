/*
 * Runs client procedures one at a time off the UI thread. Callers enqueue WorkerRequest objects
 * into a PriorityQueue. A Windows Forms timer dequeues the next request when the queue allows it,
 * the BackgroundWorker is idle and no earlier request is still outstanding, then runs the
 * request's IProcedure.Begin on a background thread. Completion, cancellation, exceptions and
 * progress are turned into WorkerEventArgs and ProgressBarEventArgs and raised through ResultEvent
 * and ProgressBarEvent. Each WorkerRequest carries an N2Key built from its parameters, so requests
 * can be matched by device, point or Guid.
 */
using JALBERIO.Common.Utilities;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.ComponentModel;
using System.Windows.Forms;

using JALBERIO.FXCommProN2.Client.Procedures;

namespace JALBERIO.FXCommProN2.Client
{
    /// <summary>
    /// Creates the queue, timer and BackgroundWorker in its constructor; the timer is started there
    /// and is not stopped anywhere in this class.
    /// </summary>
    internal class Worker
    {
        public delegate void ResultEventHandler(object sender, WorkerEventArgs wea);
        public event ResultEventHandler ResultEvent;

        public delegate void ProgressBarEventHandler(object sender, ProgressBarEventArgs pbea);
        public event ProgressBarEventHandler ProgressBarEvent;

        /// <summary>
        /// Capacity passed to PriorityQueue and checked by Enqueue and OccupancyPercent.
        /// </summary>
        private const int QUEUE_LENGTH = 10000;
        /// <summary>
        /// Interval in milliseconds; a Windows Forms timer ticks through the message loop, so the
        /// effective interval is coarser than this.
        /// </summary>
        private const int TIMER_TICK = 2;

        private BackgroundWorker _bWorker;
        private PriorityQueue _queue;
        private System.Windows.Forms.Timer _timer;
        private WorkerRequest _currentRequest;
        private int _queueLength;
        /// <summary>
        /// Set when a request is dispatched and cleared in RunWorkerCompleted. It is a guard beside
        /// IsBusy, so a new request starts only after the completion handler has raised its result.
        /// </summary>
        private bool _waitingForNetworkResponse;

        public Worker()
        {
            this.InitializeBackgoundWorker();
            _waitingForNetworkResponse = false;
            _queueLength = Worker.QUEUE_LENGTH;
            _queue = new PriorityQueue(_queueLength);
            _queue.QueueEmptyEvent += new PriorityQueue.QueueEmptyHandler(_queue_QueueEmptyEvent);
            _queue.QueueFullEvent += new PriorityQueue.QueueFullHandler(_queue_QueueFullEvent);
            _timer = new System.Windows.Forms.Timer();
            _timer.Interval = Worker.TIMER_TICK;
            _timer.Tick += new EventHandler(_timer_Tick);
            _timer.Start();

        }

        /// <summary>
        /// Returns 0 when accepted and -1 when the request is null or the queue already holds
        /// QUEUE_LENGTH items. Polling requests and Guid-keyed requests are dropped if the queue
        /// already contains an equal one, so repeated polling does not pile up; a dropped duplicate
        /// still returns 0.
        /// </summary>
        public int Enqueue(WorkerRequest request)
        {
            int r;
            if (_queue.Count < _queueLength && request != null)
            {
                if (request.ProcedureType == ProcedureType.DevicePolling || request.ProcedureType == ProcedureType.PointPolling || request.ProcedureParameters is ProcedureParamsGuid)
                {
                    if (!_queue.Contains(request))
                        _queue.Enqueue(request);
                }
                else
                {
                    _queue.Enqueue(request);
                }
                r = 0;
            }
            else
                r = -1;
            return r;
        }

        /// <summary>
        /// Asks the BackgroundWorker to cancel and tells the procedure itself to cancel, leaving
        /// the result event to RunWorkerCompleted. Returns false when _currentRequest is null.
        /// </summary>
        public bool AbortCurrentRequest()
        {
            bool bRetVal = false;

            if (_currentRequest != null)
            {
                _bWorker.CancelAsync();
                _currentRequest.Procedure.Cancel();
                bRetVal = true;
            }

            return bRetVal;
        }

        /// <summary>
        /// Unlike AbortCurrentRequest, this raises a Cancelled result at once and turns off
        /// progress reporting for the running request. It does nothing while the worker is idle.
        /// </summary>
        public void Cancel()
        {
            if (_bWorker.IsBusy)
            {
                _bWorker.WorkerReportsProgress = false;
                _bWorker.CancelAsync();
                _currentRequest.Procedure.Cancel();
                WorkerEventArgs ea = new WorkerEventArgs(_currentRequest.ProcedureType, ProcedureStatus.Cancelled, ProcedureResult.Unsuccess, "Cancelled");
                this.ResultEvent(this, ea);
            }
        }

        /// <summary>
        /// Queue fill as a whole percentage: 2,500 queued of 10,000 gives (2500 / 10000) * 100 =
        /// 25. Convert.ToInt32 rounds to the nearest integer, so a single queued request (0.01)
        /// reports 0.
        /// </summary>
        public Int32 OccupancyPercent
        {
            get
            {
                Double o;
                Double l = Convert.ToDouble(_queue.Count);
                Double n = Convert.ToDouble(_queueLength);
                try
                {
                    o = (l / n) * 100;
                }
                catch
                {
                    o = 0;
                }
                return Convert.ToInt32(o);
            }
        }

        /// <summary>
        /// These removal helpers only forward to PriorityQueue; the running request was already
        /// dequeued and is not touched by them.
        /// </summary>
        public void RemoveRequestsByPriority(Byte Priority)
        {
            _queue.RemoveRequestsByPriority(Priority);
        }

        public void RemoveQueuedDownload()
        {
            _queue.RemoveQueuedDownload();
        }

        public void RemoveRequestByHash(Int32 HashCode)
        {
            _queue.RemoveRequestByHash(HashCode);
        }

        public void RemoveRequestByAddressKey(string DeviceAddress)
        {
            _queue.RemoveRequestByAddressKey(DeviceAddress);
        }

        public void ClearQueue()
        {
            _queue.Clear();
        }

        /// <summary>
        /// True only while requests wait in the queue; the running request has already been
        /// dequeued, so IsBusy is the way to see it.
        /// </summary>
        public Boolean HasRequestsPending
        {
            get
            {
                bool result;
                if (_queue.Count > 0)
                {
                    result = true;
                }
                else
                {
                    result = false;
                }
                return result;
            }
        }

        public Boolean IsBusy
        {
            get
            {
                return _bWorker.IsBusy;
            }
        }

        public Boolean IsFull
        {
            get
            {
                return _queue.IsFull;
            }
        }

        private void InitializeBackgoundWorker()
        {
            _bWorker = new BackgroundWorker();
            _bWorker.DoWork += new DoWorkEventHandler(this._bWorker_DoWork);
            _bWorker.RunWorkerCompleted += new RunWorkerCompletedEventHandler(this._bWorker_RunWorkerCompleted);
            _bWorker.ProgressChanged += new ProgressChangedEventHandler(this._bWorker_ProgressChanged);
            _bWorker.WorkerSupportsCancellation = true;
        }

        protected PriorityQueue Queue
        {
            get
            {
                return _queue;
            }
        }

        #region EventRegion

        /// <summary>
        /// Handlers run synchronously inside the PriorityQueue call that raised the event, so the
        /// WorkerException surfaces in that call.
        /// </summary>
        private void _queue_QueueEmptyEvent(object sender)
        {
            throw new WorkerException("_queue_QueueEmptyEvent", "La coda è vuota!");
        }

        private void _queue_QueueFullEvent(object sender)
        {
            throw new WorkerException("_queue_QueueFullEvent", "La coda è piena!");
        }

        /// <summary>
        /// Dispatch step, run on the UI thread at each tick; it needs the queue's bSema to be
        /// false, a non-empty queue, an idle worker and no outstanding request. The request is
        /// stored in _currentRequest before RunWorkerAsync, so DoWork, ProgressChanged and
        /// RunWorkerCompleted all read the same request; its ProcedureParameters become
        /// DoWorkEventArgs.Argument.
        /// </summary>
        private void _timer_Tick(object sender, EventArgs e)
        {
            if (!_queue.bSema && _queue.Count > 0 && !_bWorker.IsBusy && !_waitingForNetworkResponse)
            {
                _currentRequest = _queue.Dequeue();
                // Switched back on for each request because Cancel turns it off.
                _bWorker.WorkerReportsProgress = true;
                _bWorker.RunWorkerAsync(_currentRequest.ProcedureParameters);
                _waitingForNetworkResponse = true;
            }
        }

        /// <summary>
        /// Runs on a thread-pool thread. The procedure gets the worker and the event args, so it
        /// can report progress and check CancellationPending; its return value becomes e.Result.
        /// </summary>
        private void _bWorker_DoWork(object sender, DoWorkEventArgs e)
        {
            BackgroundWorker worker = sender as BackgroundWorker;
            e.Result = _currentRequest.Procedure.Begin(worker, e);
        }

        /// <summary>
        /// A cancellation gives status Cancelled with result Unsuccess. Otherwise
        /// Convert.ToBoolean(e.Result) picks Success or Unsuccess, both with status Completed and
        /// message "Ready"; Convert.ToBoolean(null) is false, so a procedure returning null counts
        /// as Unsuccess.
        /// </summary>
        private void _bWorker_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            // When the procedure throws, e.Error is set and ResultEvent reports an Unsuccess
            // result carrying the error message.
            if (e.Error == null)
            {
                if (e.Cancelled)
                {
                    WorkerEventArgs wea;
                    // Plugin requests get the request's ProcedureParameters in the args so a
                    // handler can tell which plugin request finished; the same split repeats in
                    // every branch below.
                    if (_currentRequest.ProcedureType != ProcedureType.GenericCustomPlugInType)
                    {
                        wea = new WorkerEventArgs(_currentRequest.ProcedureType, ProcedureStatus.Cancelled, ProcedureResult.Unsuccess, "Cancelled");
                    }
                    else
                    {
                        wea = new WorkerEventArgs(_currentRequest.ProcedureType, ProcedureStatus.Cancelled, ProcedureResult.Unsuccess, _currentRequest.ProcedureParameters, "Cancelled");
                    }
                    this.ResultEvent(this, wea);                    
                }
                else
                {
                    WorkerEventArgs wea;
                    if ((Convert.ToBoolean(e.Result) == true))
                    {
                        if (_currentRequest.ProcedureType != ProcedureType.GenericCustomPlugInType)
                        {
                            wea = new WorkerEventArgs(_currentRequest.ProcedureType, ProcedureStatus.Completed, ProcedureResult.Success, "Ready");
                        }
                        else
                        {
                            wea = new WorkerEventArgs(_currentRequest.ProcedureType, ProcedureStatus.Completed, ProcedureResult.Success, _currentRequest.ProcedureParameters, "Ready");
                        }
                        this.ResultEvent(this, wea);
                    }
                    else
                    {
                        if (_currentRequest.ProcedureType != ProcedureType.GenericCustomPlugInType)
                        {
                            wea = new WorkerEventArgs(_currentRequest.ProcedureType, ProcedureStatus.Completed, ProcedureResult.Unsuccess, "Ready");
                        }
                        else
                        {
                            wea = new WorkerEventArgs(_currentRequest.ProcedureType, ProcedureStatus.Completed, ProcedureResult.Unsuccess, _currentRequest.ProcedureParameters, "Ready");
                        }
                        this.ResultEvent(this, wea);
                    }
                }
            }
            else
            {
                WorkerEventArgs wea;
                if (_currentRequest.ProcedureType != ProcedureType.GenericCustomPlugInType)
                {
                    wea = new WorkerEventArgs(_currentRequest.ProcedureType, ProcedureStatus.Completed, ProcedureResult.Unsuccess, e.Error.Message);
                }
                else
                {
                    wea = new WorkerEventArgs(_currentRequest.ProcedureType, ProcedureStatus.Completed, ProcedureResult.Unsuccess, _currentRequest.ProcedureParameters, e.Error.Message);
                }
                _waitingForNetworkResponse = false;
                this.ResultEvent(this, wea);
            }
            // Cleared on every path after ResultEvent returns, so the next tick can dispatch; a
            // request enqueued by a result handler is picked up on a later tick.
            _waitingForNetworkResponse = false;
        }

        /// <summary>
        /// Runs on the UI thread; pairs the reported percentage with the current request's type and
        /// passes UserState through as UserData.
        /// </summary>
        private void _bWorker_ProgressChanged(object sender, ProgressChangedEventArgs e)
        {
            ProgressBarEventArgs pbea = new ProgressBarEventArgs(e.ProgressPercentage, _currentRequest.ProcedureType);
            pbea.UserData = e.UserState;
            this.ProgressBarEvent(this, pbea);
        }
        #endregion

    }


    /// <summary>
    /// Read-only result record; ProcedureParam stays null unless the five-argument constructor is
    /// used, which Worker does only for GenericCustomPlugInType.
    /// </summary>
    public class WorkerEventArgs : EventArgs
    {
        public WorkerEventArgs(ProcedureType procType, ProcedureStatus status, ProcedureResult res, string s)
        {
            _procedureType = procType;
            _status = status;
            _result = res;
            _message = s;
        }

        public WorkerEventArgs(ProcedureType procType, ProcedureStatus status, ProcedureResult res, ProcedureParams ProcedureParam, string s)
        {
            _procedureType = procType;
            _status = status;
            _result = res;
            _ProcedureParam = ProcedureParam;
            _message = s;
        }

        public ProcedureType ProcedureType
        {
            get
            {
                return _procedureType;
            }
        }

        public ProcedureResult Result
        {
            get
            {
                return _result;
            }
        }

        public ProcedureStatus Status
        {
            get
            {
                return _status;
            }
        }

        public string Message
        {
            get
            {
                return _message;
            }
        }

        public ProcedureParams ProcedureParam
        {
            get
            {
                return _ProcedureParam;
            }
        }
        private ProcedureType _procedureType;
        private ProcedureResult _result;
        private ProcedureStatus _status;
        private string _message;
        private ProcedureParams _ProcedureParam;


    }

    /// <summary>
    /// Message holds a ProcedureType, not text: it names the procedure the percentage belongs to.
    /// </summary>
    public class ProgressBarEventArgs : EventArgs
    {
        public ProgressBarEventArgs(Int32 val, ProcedureType s)
        {
            _progressBarValue = val;
            _message = s;
        }

        public Int32 ProgressBarValue
        {
            get
            {
                return _progressBarValue;
            }
            set
            {
                _progressBarValue = value;
            }
        }

        public ProcedureType Message
        {
            get
            {
                return _message;
            }
            set
            {
                _message = value;
            }
        }

        public Object UserData
        {
            get
            {
                return _userData;
            }
            set
            {
                _userData = value;
            }
        }

        private Int32 _progressBarValue;
        private ProcedureType _message;
        private Object _userData;
    }

    public class WorkerRequest : IComparable
    {
        public WorkerRequest(IProcedure procedure, ProcedureType type, ProcedureParams pars, Int32 prio)
        {
            _procedure = procedure;
            _procedureType = type;
            _parameters = pars;
            _priority = prio;
            // WorkerRequest does not override GetHashCode, so _hash comes from object.GetHashCode
            // and is fixed per instance.
            _hash = this.GetHashCode();
            // CreateKey is virtual and reads _parameters, so _parameters must be assigned before
            // this call.
            _Key = CreateKey();
        }

        /// <summary>
        /// Equal _hash values give 0. Otherwise only the priorities are compared, so two different
        /// requests at priority 3 also give 0, and priorities 2 against 5 give a negative result.
        /// </summary>
        public int CompareTo(object obj)
        {
            if (!(obj is WorkerRequest))
                throw new ArgumentException("Compared object isn't a WorkerRequest object.");
            if (_hash != ((WorkerRequest)obj)._hash)
            {
                WorkerRequest p = (WorkerRequest)obj;
                return _priority.CompareTo(p.Priority);
            }
            else
                return 0;
        }

        public IProcedure Procedure
        {
            get
            {
                return _procedure;
            }
        }

        public ProcedureType ProcedureType
        {
            get
            {
                return _procedureType;
            }
        }

        public ProcedureParams ProcedureParameters
        {
            get
            {
                return _parameters;
            }
        }

        public Int32 Priority
        {
            get
            {
                return _priority;
            }
        }

        public Int32 HashCode
        {
            get
            {
                return _hash;
            }
        }

        public N2Key Key
        {
            get
            {
                return (this._Key);
            }
        }

        /// <summary>
        /// An overload, not an override of Object.Equals: requests match when their keys are equal
        /// and their priorities are equal, so the same point at two priorities counts as two
        /// requests. Requests whose parameters are not point, device polling or Guid parameters all
        /// share an equal default key and differ only by priority.
        /// </summary>
        public Boolean Equals(WorkerRequest Request)
        {
            Boolean Result = false;
            // Compares the key of this request with the key of the other request.
            if (this.Key.Equals(Request.Key))
            {
                if (this.Priority == Request.Priority)
                {
                    Result = true;
                }
            }
            return Result;
        }

        /// <summary>
        /// Compares the address only, so it finds requests keyed by the device itself as well as
        /// requests keyed by any of its points.
        /// </summary>
        public Boolean Contains(string DeviceAddress)
        {
            return (_Key.Matches(DeviceAddress));
        }

        /// <summary>
        /// Matches a single point; ObjectNumber is compared as the string the key stored.
        /// </summary>
        public Boolean Contains(string DeviceAddress, string RegionIndex, string ObjectNumber)
        {
            return (_Key.Matches(DeviceAddress, RegionIndex, ObjectNumber));
        }

        #region protected
        /// <summary>
        /// The key's shape follows the parameter type. Point parameters give address, region and
        /// object number; device polling parameters give the address only; ProcedureParamsGuid
        /// gives a GuidN2Key; anything else gives a key with none of these taken from a target.
        /// </summary>
        virtual protected N2Key CreateKey()
        {
            if (_parameters is PointProcedureParams)
            {
                return new N2Key((ICommProN2Point)((PointProcedureParams)_parameters).N2Point);
            }
            else if (_parameters is DevicePollingProcedureParams)
            {
                return new N2Key((IN2Device)((DevicePollingProcedureParams)_parameters).N2Device);
            }
            else if (_parameters is JALBERIO.FXCommProN2.Client.Procedures.ProcedureParamsGuid)
            {
                return new GuidN2Key(((Procedures.ProcedureParamsGuid)_parameters).UniqueKey);
            }
            else
            {
                return new N2Key();
            }
        }
        #endregion

        protected IProcedure _procedure;
        protected ProcedureType _procedureType;
        protected ProcedureParams _parameters;
        protected Int32 _priority;
        protected Int32 _hash;
        protected N2Key _Key; 
    }

    /// <summary>
    /// Identifies the target of a request by three strings. A device key and a point key on the
    /// same device differ in region and object number but both pass Matches with that device
    /// address.
    /// </summary>
    public class N2Key
    {
        #region constructors
        public N2Key()
        {
        }

        public N2Key(IN2Device Device)
        {
            _deviceAddress = Device.N2Address;
        }

        public N2Key(ICommProN2Point Point)
        {
            _deviceAddress = Point.DeviceAddress;
            _regionIndex = Point.RegionIndex;
            // The ushort is stored via ToString, so 12 becomes "12", the form Matches compares
            // against.
            _objectNumber = Point.ObjectNumber.ToString();
        }
        #endregion

        #region properties

        public String DeviceAddress
        {
            get
            {
                return this._deviceAddress;
            }
        }

        public String RegionIndex
        {
            get
            {
                return this._regionIndex;
            }
        }

        public String ObjectNumber
        {
            get
            {
                return this._objectNumber;
            }
        }

        #endregion

        #region public methods

        public Boolean Matches(String DeviceAddress)
        {
            if (DeviceAddress != this._deviceAddress)
                return (false);
            else
                return (true);
        }

        public Boolean Matches(String DeviceAddress, String RegionIndex, String ObjectNumber)
        {

            if ((DeviceAddress == this._deviceAddress) && (RegionIndex == this._regionIndex) && (ObjectNumber == this._objectNumber))
                return (true);
            else
                return (false);
        }

        /// <summary>
        /// Value equality over all three fields; null or any object that is not an N2Key gives
        /// false.
        /// </summary>
        public override Boolean Equals(Object obj)
        {
            Boolean Result = false;
            N2Key Key = (obj as N2Key);
            if ((Key != null) && (this._deviceAddress == Key.DeviceAddress) && (this._regionIndex == Key.RegionIndex) && (this._objectNumber == Key.ObjectNumber))
                Result = true;
            return (Result);
        }

        public override Int32 GetHashCode()
        {
            return (base.GetHashCode());
        }
        #endregion

        #region private members
        private String _deviceAddress = String.Empty;
        private String _regionIndex = String.Empty;
        private String _objectNumber = String.Empty;
        #endregion
    }

    /// <summary>
    /// Key for requests built from ProcedureParamsGuid; its Equals compares only the Guid and
    /// returns false for any object that is not a GuidN2Key.
    /// </summary>
    public class GuidN2Key : N2Key
    {
        #region private members
        private Guid _key;
        #endregion

        public Guid Key
        {
            get { return _key; }
        }
    
        public GuidN2Key(Guid key)
        {
            _key = key;
        }
        public override bool Equals(object obj)
        {
            bool ret = false;
            GuidN2Key tmp = (obj as GuidN2Key);
            if (tmp != null)
                ret = tmp.Key.CompareTo(_key) == 0;
            return ret;
        }   
    }
}
