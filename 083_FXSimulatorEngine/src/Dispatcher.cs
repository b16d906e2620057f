/*
 * Runs the simulator's dispatcher, which sits between the GUI and the simulated core devices.
 * Commands from Execute go onto a DispatcherCommandQueue, whose thread calls pExecute; pExecute
 * sets the dispatcher state and starts or resumes the pWatchListMng worker thread. On each pass
 * the worker acts on that state: it pushes pending input writes into core device 0's write lists
 * (pEmptyWriteList), turns watch-list entries into core-device watch entries (pSpoolWatchList),
 * and sends run, step or stop commands to every core device. The worker returns only on DispClose,
 * which Dispose sets before joining it. Core-device events come back through handlers that raise
 * the clock-tick event or drop finished write entries.
 */
using System;
using System.Collections.Generic;
using JALBERIO.Common.Items;
using JALBERIO.Common.Types;
using JALBERIO.Common.Types.Signals;
using SignalType = JALBERIO.Common.Signals.SignalType;
using System.Collections;
using JALBERIO.Common.Collections;
using JALBERIO.Common.Threading;
using System.Threading;
using System.Diagnostics;
using JALBERIO.FX.Simulator.ControllerEngine;
using JALBERIO.FX;
using JALBERIO.FX.Devices;
using Type = JALBERIO.Common.Types.Type;
using Converter = JALBERIO.Common.Items.Converter;
using ISimulableInput = JALBERIO.FX.ISimulableInput;
using ISimulableOutput = JALBERIO.FX.ISimulableOutput;
using ISimulableItem = JALBERIO.FX.ISimulableItem;

namespace FXSimulatorEngine
{
    /// <summary>
    /// State as reported to the GUI; SimStatus derives it from the internal eDispatcherState.
    /// </summary>
    public enum eDispState
    {
        SimStop = 0x00000000,
        SimRun = 0x00000001,
        SimOffline = 0x00000002,
        SimStateCross = 0x00000003,			//SimStateCross is used when the engine is Halting (so, not true stop) and the GUI is Stopping or when the engine is Stopping and the GUI is Starting
    }

    /// <summary>
    /// Internal states read by the worker loop; the values are distinct powers of two, but the code
    /// here only compares them for equality.
    /// </summary>
    enum eDispatcherState
    {
        DispNone = 0x00000000,
        DispStop = 0x00000001,
        DispRun = 0x00000002,
        DispStep = 0x00000004,
        DispClose = 0x00000008,
        DispOffline = 0x00000010,
        DispInitRun = 0x00000020,
        DispInitStep = 0x00000040
    }

    /// <summary>
    /// Signature of CoreDeviceClockTick, raised with the ticking device's TimeOrig and its index in
    /// moCoreDevices.
    /// </summary>
    public delegate void CoreDeviceClockUpdate(DateTime dt, int idx);
    public delegate void ValueWrittenHandler(ISimulableInput simInput);

    public partial class Dispatcher : IDisposable
    {
        #region Events
        public event mdlWatchListUpdate ChangeDspWatchList;
        /// <summary>
        /// Raised from oCoreDev_ClockTick with no null check, so a subscriber has to be attached
        /// before a device ticks.
        /// </summary>
        public event CoreDeviceClockUpdate CoreDeviceClockTick;
        #endregion

        #region Private members
        private CoreDevices moCoreDevices = null; //contains the list of the CDT
        private DispatcherWatchList moWatchList = null; //holds the watchlist
        private DispatcherWriteList moWriteList = null; //holds the write list
        private Thread mthWatchListMng = null; //thread that processes all the changes in the watchlist and the write list
        private DispatcherCommandQueue moCommandQueue = null; //this queue holds the commands until they are executed by the Utility thread.
        private bool disposed;
        int miTimeSlice = 0;   //Time Slice between 2 responses
        /// <summary>
        /// Written only through the State setter under rwlState; the worker thread and pExecute
        /// both move it between states.
        /// </summary>
        private eDispatcherState meDispState;
        /// <summary>
        /// One slot per core device, reallocated by InitApplication and filled by
        /// pPickUpCorDevState with each device's last read state.
        /// </summary>
        private eCoreDeviceState[] moCoreStates;

        /// <summary>
        /// This object is used to acquire a lock when the state is checked or modified.
        /// </summary>
        private ReaderWriterLock rwlState;
        #endregion

        /// <summary>
        /// The worker thread suspends itself through this object when it reaches DispStop; pExecute
        /// resumes it for run or step and Dispose resumes it for close.
        /// </summary>
        private SuspendRequestor suspenderWatchList = new SuspendRequestor();

        #region Getters and Setters
        /// <summary>
        /// The setter pushes the value to each core device present at that moment; a device added
        /// later by InitApplication does not get it from here.
        /// </summary>
        public int TimeSlice
        {
            set
            {
                CoreDevice oCoreDev;
                foreach (object coreDevice in this.moCoreDevices)
                {
                    oCoreDev = (CoreDevice)coreDevice;
                    oCoreDev.TimeSlice = value;
                }
                miTimeSlice = value;
            }
            get { return miTimeSlice; }
        }

        /// <summary>
        /// Gets the simulator status as required by the GUI: SimStop, SimRun or SimOffline.
        /// </summary>
        public eDispState SimStatus
        {
            // Collapses internal states into three: the run and init-run states map to SimRun,
            // offline maps to SimOffline, and stop, step, init-step, close and none all map to
            // SimStop, so a single step reports as stopped throughout.
            get
            {
                switch (this.State)
                {
                    case eDispatcherState.DispStop:
                    case eDispatcherState.DispStep:
                    case eDispatcherState.DispNone:
                    case eDispatcherState.DispClose:
                    case eDispatcherState.DispInitStep:
                        return eDispState.SimStop;
                    case eDispatcherState.DispRun:
                    case eDispatcherState.DispInitRun:
                        return eDispState.SimRun;
                    case eDispatcherState.DispOffline:
                        return eDispState.SimOffline;
                    default:
                        return eDispState.SimOffline;
                }
            }
        }

        /// <summary>
        /// Gets or sets the reference to the current dispatcher state.
        /// </summary>
        private eDispatcherState State
        {
            get { return meDispState; }
            // Takes the writer lock with timeout -1, which waits with no time limit.
            set {
                this.rwlState.AcquireWriterLock(-1);
                this.meDispState = value;
                this.rwlState.ReleaseWriterLock();
            }
        }

        /// <summary>
        /// Gets a reference to the Dispatcher's WatchList
        /// </summary>
        private DispatcherWatchList WatchList
        {
            get { return moWatchList; }
        }

        private DispatcherWriteList WriteList
        {
            get { return moWriteList; }
        }
        #endregion

        /// <summary>
        /// Constructor of the Dispatcher.
        /// </summary>
        public Dispatcher()
        {
            // The core device list starts empty; InitApplication adds devices later.
            this.disposed = false;

            //Counts coreDevice also but they are not yet loaded
            this.moCoreDevices = new CoreDevices();

            //Create the write queue
            this.moWriteList = new DispatcherWriteList();

            //Create the watch queue
            this.moWatchList = new DispatcherWatchList();

            // Created before the first State assignment because the State setter takes this lock.
            this.rwlState = new ReaderWriterLock();

            // The worker thread is created below but not started; the first SimRun or SimStep
            // handled in pExecute calls Start on it.
            this.State = eDispatcherState.DispStop;

            //Now create the watch management thread in suspended state.
            this.mthWatchListMng = new Thread(new ThreadStart(this.pWatchListMng));
            // The worker's loop is pWatchListMng; it ends only when it sees DispClose.
            this.mthWatchListMng.Name = "Thread_Dispatcher";

            //Queues command requests.
            moCommandQueue = new DispatcherCommandQueue();
            // The queue starts its own thread in its constructor, and that thread calls pExecute
            // for each dequeued command, so pExecute never runs on the caller's thread.
            moCommandQueue.DequeuedElement += new DispatcherCommandQueue.DequeuedElementEventHandler(this.pExecute);
        }

        /// <summary>
        /// Drops every Removable watch entry straight away, on the calling thread: its core-device
        /// entry is taken out of device 0's hardware or variable watch list, the entry leaves
        /// moWatchList and is marked Removed. Object entries are removed from moWatchList only.
        /// </summary>
        public void ClearRemovableFromWatchList()
        {
            // Needs at least one core device, since index 0 is read unconditionally.
            CoreDevice oCoreDev = moCoreDevices.Item(0);
            IList lst = new ArrayList();
            WatchEntry itm = null;
            IEnumerator enumerator = moWatchList.GetEnumerator();
            while(enumerator.MoveNext())
            {
                itm = (WatchEntry)enumerator.Current;
                if (itm.State == eListEntryState.Removable)
                {
                    lst.Add(itm);
                    switch (itm.ListType)
                    {
                        case eListableType.Signal:
                            oCoreDev.HwWatchList.Remove(itm.OutputObj);
                            break;
                        case eListableType.Variable:
                            oCoreDev.WatchList.Remove(itm.OutputObj);
                            break;
                        case eListableType.Object:
                            break;
                    }
                }
            }
            // The second loop does the ClearThis calls, so moWatchList is never changed while its
            // own enumerator is still in use.
            enumerator = lst.GetEnumerator();
            while (enumerator.MoveNext())
            {
                itm = (WatchEntry)enumerator.Current;
                moWatchList.ClearThis(itm);
                itm.State = eListEntryState.Removed;
            }
            // Flags the list so the worker's next pSpoolWatchList pass walks it again.
            moWatchList.Changed = true;
        }

        #region IDisposable Members
        /// <summary>
        /// Method used to free managed and unmanaged resources.
        /// Disposes of thei Dispatcher thread and queue thread.
        /// </summary>
        /// <param name="disposing"></param>
        protected virtual void Dispose(bool disposing)
        {
            // Check to see if Dispose has already been called.
            if (!this.disposed && disposing)
            {
                // Release disposable objects used by this instance here.
                if (this.State == eDispatcherState.DispStop && this.mthWatchListMng.IsAlive)
                {
                    // When stopped, the worker is suspended in its DispStop branch; setting
                    // DispClose before resuming lets its next loop pass reach the return, so the
                    // Join below can finish.
                    this.State = eDispatcherState.DispClose;
                    // If the worker is running or was never started, only the state is changed; a
                    // running loop sees DispClose within its next pass.
                    suspenderWatchList.Resume();
                }
                else
                    this.State = eDispatcherState.DispClose;
                
                // Wait for the thread to end
                if (this.mthWatchListMng != null)
                    if (this.mthWatchListMng.IsAlive)
                        this.mthWatchListMng.Join();

                // Release disposable objects used by this instance here.
                foreach (CoreDevice cd in moCoreDevices)
                {
                    // Core devices are disposed only after the worker has ended, so the worker
                    // never touches a disposed device.
                    cd.Dispose();
                }

                //Release the queue for the Executed commands.
                if (moCommandQueue != null)
                    moCommandQueue.Dispose();
            }

            // Note disposing has been done.
            disposed = true;
        }

        /// <summary>
        /// Implements the Dispose function from IDisposable
        /// </summary>
        public void Dispose()
        {
            // This object will be cleaned up by the Dispose method.
            // Therefore, you should call GC.SupressFinalize to take this object off the finalization queue 
            // and prevent finalization code for this object from executing a second time.
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Destructor that calls the Dispose method
        /// </summary>
        ~Dispatcher()
        {
            // Called with false, so Dispose(bool) skips all cleanup and only marks the object as
            // disposed.
            Dispose(false);
        }

        #endregion

        #region Public methods

        /// <summary>
        ///Executes the command in the queue
        /// </summary>
        /// <param name="command">The command to be executed.</param>
        public eErrorCode Execute(eCommand command)
        {
            // Only queues the command, so ERR_NO means "queued"; the result pExecute returns later
            // on the queue thread is not passed back here.
            this.moCommandQueue.Enqueue(command);
            return eErrorCode.ERR_NO;
        }

        /// <summary>
        ///Write the input in the WriteList
        /// </summary>
        /// <param name="item">The input to be written</param>
        public void WriteInput(ISimulableInput item)
        {
            // Queued only; pEmptyWriteList on the worker thread later converts the value to raw
            // bytes and hands it to the core device.
            WriteEntry writeEntry = new WriteEntry(item);
            this.WriteList.Add(writeEntry);
        }

        /// <summary>
        /// Removes a reference to an output to be watched from the watch list.
        /// </summary>
        /// <param name="item"></param>
        public void RemoveWatch(ISimulableOutput item)
        {
            // Only changes the dispatcher's list; any change to the core device's watch lists
            // happens later, in pSpoolWatchList.
            this.WatchList.Remove(item);
        }

        /// <summary>
        /// Builds the core-device watch entry for one watched item. With bSwitch true it reads the
        /// value once through InstantValueOnStop and returns the raw bytes. With bSwitch false it
        /// stores the entry in itm.OutputObj, registers it with InstantValueOnRun on the matching
        /// device list and returns null.
        /// </summary>
        private byte[] InstantValueRunTimeOrNot(bool bSwitch, ref CoreDevice ocd, WatchEntry itm)
        {
            // pResumeFwCtx runs first because it also sets itm.ListType, which the switch below
            // depends on.
            DispaFWCntxt cntxt = pResumeFwCtx(itm);
            FWContext fwc;

            switch (itm.ListType)
            {
                case eListableType.Signal:
                    // A signal with no firmware context yields null, without building an entry.
                    if (((ISimulableItem)itm.SimOutput).GetFWContext() == null) return null;
                    fwc = ((ISimulableItem)itm.SimOutput).GetFWContext();
                    HwOutputEntry ioWatchEntry;

                    // A plain signal descriptor gets an HwOutputEntry; any other context here is
                    // cast to the XTXP descriptor, whose XTXP and channel addresses go into the
                    // entry.
                    if (fwc is FWSignalDesc)
                    {
                        ioWatchEntry = new HwOutputEntry(cntxt.Index, (uint)cntxt.Size);
                    }
                    else
                    {
                        // The address values are narrowed to byte and ushort before they go into
                        // the entry.
                        FW_XTXP_SignalDesc fwXTXP = (FW_XTXP_SignalDesc)fwc;
                        ioWatchEntry = new XTXPOutputEntry(cntxt.Index, (uint)cntxt.Size,
                                                           (byte)(fwXTXP.XTXP_Address),
                                                           (ushort)(fwXTXP.Channel_Address));
                    }

                    // The stop path returns the bytes filled in by the read and never touches
                    // itm.OutputObj.
                    if (bSwitch)
                    {
                        ocd.InstantValueOnStop(ioWatchEntry);
                        return ioWatchEntry.rwbVarValue;
                    }

                    // On the run path the entry is kept in OutputObj so a later removal can find
                    // it in the device list.
                    itm.OutputObj = ioWatchEntry;
                    ocd.InstantValueOnRun(ocd.HwWatchList, ioWatchEntry);
                    break;
                case eListableType.Variable:
                    OutputEntry varWatchEntry;
                    varWatchEntry = new OutputEntry(cntxt.Index, (UInt16)cntxt.Size);
                    if (bSwitch)
                    {
                        ocd.InstantValueOnStop(varWatchEntry);
                        return varWatchEntry.rwbVarValue;
                    }
                    itm.OutputObj = varWatchEntry;
                    ocd.InstantValueOnRun(ocd.WatchList, varWatchEntry);
                    break;
                // Object entries use the context's offset and database type as well as its index
                // and size, and they go into the variable WatchList, not HwWatchList.
                case eListableType.Object:
                    ObjOutWritableEntry objWatchEntry = new ObjOutWritableEntry(cntxt.Index,
                                                                                 cntxt.Offset,
                                                                                 (ushort)cntxt.Size,
                                                                                 cntxt.DBType
                                                                               );
                    if (bSwitch)
                    {
                        ocd.InstantValueOnStop(objWatchEntry);
                        return objWatchEntry.rwbVarValue;
                    }
                    itm.OutputObj = objWatchEntry;
                    ocd.InstantValueOnRun(ocd.WatchList, objWatchEntry);
                    break;

            }
            // Reached by every run-path call and by any ListType the switch does not handle.
            return null;
        }


        /// <summary>
        /// Adds a reference to an output to be watched from the watch list.
        /// </summary>
        /// <param name="output">The object to be added.</param>
        /// <param name="mode">Running mode for the object.</param>
        /// <returns></returns>
        public Value AddWatch(ISimulableOutput output, eWatchMode mode)
        {
            // Instant watching of a stopped simulation reads the value now and returns it. While
            // the simulation is running the output is only registered, and null is returned.
            if (mode == eWatchMode.InstantWatching)
            {
                // Only core device 0 is used for instant reads.
                CoreDevice ocd = moCoreDevices.Item(0);
                // DispStop is the only state that reads at once; init-run, step and the rest all
                // take the deferred branch.
                if (State == eDispatcherState.DispStop)
                {
                    WatchEntry itm = new WatchEntry(output, eListEntryState.Dispatchable);

                    //Get RAW value
                    byte[] rawVal = InstantValueRunTimeOrNot(true, ref ocd, itm);
                    // The raw bytes are turned into a Value using the output's type info, then
                    // pushed to the output with UpdateValue and returned.
                    Value val = (Value)Converter.RawToValue((IType)(itm.SimOutput.GetTypeInfo()), rawVal, false);
                    output.UpdateValue(val);
                    return val;
                }
                else
                {
                    //The simulation is not stopped this IWO will be handled by dispatcher onlly when subsequently updated
                    this.WatchList.AddInstantWatch(output);
                }
            }
            else
            {
                // Non-instant modes are always added to the watch list and the method returns
                // null.
                this.WatchList.Add(output);
            }
            return null;
        }

        #endregion

        /// <summary>
        /// Creates one CoreDevice sized from the device configuration, subscribes to its events and
        /// returns its index in moCoreDevices, so the first call returns 0 and the second returns
        /// 1.
        /// </summary>
        public int InitApplication(Device DevCfg, bool useFailRelay)
        {
            // CDB, DDB and SDB sizes come straight from the firmware dimension block.
            int numCDB = DevCfg.FwDimension.CDB;
            int numDDB = DevCfg.FwDimension.DDB;
            int numSDB = DevCfg.FwDimension.SDB;
            // Each HW port adds one to exactly one of four byte counters, chosen by its direction
            // and by whether its channel type is Analog.
            byte numAI = 0, numAO = 0, numBI = 0, numBO = 0, numObj = Convert.ToByte(DevCfg.MaxNumObjects);

            foreach (HWPort item in DevCfg.HWPorts)
            {
                if (item.Direction == eDirection.Input)
                { if (item.Type == JALBERIO.Common.Devices.eChannelType.Analog) numBI++; else numAI++; }
                else
                { if (item.Type == JALBERIO.Common.Devices.eChannelType.Analog) numBO++; else numAO++; }
            }

            // The last argument selects the Failure extension when useFailRelay is set and Empty
            // otherwise.
            CoreDevice oCorDev = new CoreDevice(numCDB, numDDB, numSDB, numAI, numAO, numBI, numBO, numObj, (byte)(useFailRelay ? EnumBExtension.Failure : EnumBExtension.Empty) );

            moCoreDevices.Add(oCorDev);

            // These handlers link device events back to the dispatcher: watch-list changes, clock
            // ticks and finished writes.
            oCorDev.ChangeWatchList += new dlgWatchListUpdating(oCoreDev_ChangeWatchList);
            oCorDev.ClockTick += new ClockUpdate(oCoreDev_ClockTick);
            oCorDev.ObjProcWriteDone += new WriteDoneHandler(oCoreDev_ObjProcWriteDone);
            // Reallocated after each add so that pPickUpCorDevState has one slot per device;
            // earlier readings are lost.
            this.moCoreStates = new eCoreDeviceState[moCoreDevices.Count];
            // The index is later used by LoadApplication, SetStartTime and CoreDeviceClockTick.
            return moCoreDevices.Count - 1;
        }

        /// <summary>
        /// idx is the value returned by InitApplication.
        /// </summary>
        public eErrorCode LoadApplication(string ExportStream, int idx)
        {
            eErrorCode res = this.moCoreDevices.Item(idx).LoadApplication(ExportStream);
            // The state is reset to DispStop whatever the load returned, including on error.
            this.State = eDispatcherState.DispStop;
            return res;

        }
        /// <summary>
        /// Maps load errors to GUI text; any code not listed, ERR_NO included, gets the default
        /// message about unconnected mandatory items.
        /// </summary>
        public string LoadingErrorMsg(eErrorCode Err)
        {
            string msg = "";
            switch (Err)
            {
                case eErrorCode.ERR_APP_FORMAT:
                    msg = "Wrong Application Format";
                    break;
                case eErrorCode.ERR_APP_LENGTH:
                    msg = "Wrong Application Length";
                    break;
                case eErrorCode.ERR_INITIALIZATION:
                    msg = "Wrong Initialization";
                    break;
                case eErrorCode.ERR_INVALIDENV:
                    msg = "Invalid Environment";
                    break;
                case eErrorCode.ERR_INVPARAM:
                    msg = "Invalid Param";
                    break;
                case eErrorCode.ERR_MEM_LENGTH:
                    msg = "Wrong Memory length";
                    break;
                case eErrorCode.ERR_SDB_LENGTH:
                    msg = "Wrong Database length";
                    break;
                case eErrorCode.ERR_TOOMANY_OBJ:
                    msg = "Too many objects";
                    break;
                case eErrorCode.ERR_UNKNOWN_OBJ:
                    msg = "Unknown object";
                    break;
                default:
                    msg = "The simulation cannot start:\n some mandatory items are not connected.";
                    break;

            }
            return msg;
        }

        /// <summary>
        /// Sets the same time origin on every core device; oCoreDev_ClockTick later reports this
        /// TimeOrig with each tick.
        /// </summary>
        public void SetStartTime(DateTime dt)
        {
            CoreDevice oCorDev;
            foreach (object coreDevice in this.moCoreDevices)
            {
                oCorDev = (CoreDevice)coreDevice;
                oCorDev.TimeOrig = dt;
            }
        }

        public void SetStartTime(DateTime dt, int devIdx)
        {
            // An index at or above Count is silently ignored.
            if(devIdx < moCoreDevices.Count)
                moCoreDevices.Item(devIdx).TimeOrig = dt;
        }

        /// <summary>
        /// Disposes every core device and empties the list; a later InitApplication call starts
        /// again at index 0.
        /// </summary>
        public void Clear()
        {
            CoreDevice oCoreDev;
            foreach(object cd in this.moCoreDevices)
            {
                oCoreDev = (CoreDevice)cd;
                oCoreDev.Dispose();
            }
            this.moCoreDevices.Clear();
        }

        #region Private methods
        /// <summary>
        /// Executes a command taken from the command queue.
        /// </summary>
        /// <param name="command">The command to be executed.</param>
        /// <returns>The result of the command.</returns>
        private eErrorCode pExecute(eCommand command)
        {
            eErrorCode res;
            // Serialises command handling; the calls run one at a time on the queue thread.
            lock (this)
            {
                switch (command)
                {
                    // Steps only after one full loop in the worker: InitStep steps every device
                    // and waits, Step flushes writes and watches once more and sets DispStop.
                    case eCommand.SimStep:
                        this.State = eDispatcherState.DispInitStep;
                        // A Thread can be started only once, so after its first Start the
                        // suspended worker is resumed, not started again.
                        if (!this.mthWatchListMng.IsAlive)
                            this.mthWatchListMng.Start();
                        else
                            suspenderWatchList.Resume();

                        //wait until the step has been completed
                        do
                        {
                        } while (this.State != eDispatcherState.DispStop);
                        // The loop above spins until the worker sets DispStop, so the queue thread
                        // is blocked and later commands wait until the step is over.
                        break;

                    // If the worker was never started, nothing has run and the command does
                    // nothing.
                    case eCommand.SimStop:
                        if (this.mthWatchListMng.IsAlive)
                        {
                            foreach (CoreDevice cd in this.moCoreDevices)
                            {
                                // Stops at the first device that reports an error and returns it;
                                // the state then stays as it was.
                                res = cd.Execute(command);
                                if (res != eErrorCode.ERR_NO)
                                    return res;
                            }
                            // Spins until every device reports stopped or offline; only then does
                            // DispStop wake the worker's stop branch, which suspends the worker.
                            pPickUpCorDevState(eCoreDeviceState.CorDevStop | eCoreDeviceState.CorDevOffLine);
                            this.State = eDispatcherState.DispStop;
                        }
                        break;

                    // The worker's next pass sees DispInitRun, flushes pending writes and watches,
                    // starts every device and moves to DispRun.
                    case eCommand.SimRun:
                        this.State = eDispatcherState.DispInitRun;
                        if (!this.mthWatchListMng.IsAlive)
                            this.mthWatchListMng.Start();
                        else
                            suspenderWatchList.Resume();
                        break;
                }
            }
            return eErrorCode.ERR_NO;
        }

        /// <summary>
        /// Pick up the LastState from all the configured CoreDevices
        /// </summary>
        /// <param name="WaitState">State that we are waiting for</param>
        private void pPickUpCorDevState(eCoreDeviceState WaitState)
        {
            // Blocks for each device in turn until its CorDevState shares a bit with WaitState;
            // the while condition never ends the loop for a non-zero WaitState, only the break
            // does.
            for (int i = 0; i < moCoreDevices.Count; i++)
            {
                do
                {
                    // The last state read for each device stays in moCoreStates.
                    moCoreStates[i] = ((CoreDevice)moCoreDevices.Item(i)).CorDevState;
                    if ((moCoreStates[i] & WaitState) != 0)
                        break;
                } while (WaitState != 0);
            }
        }

        /// <summary>
        /// This method resumes the entryes in the watchlist and translates the objects' attributes,
        /// index, offset, length, db type, to be written in the fw entry
        /// </summary>
        /// <param name="itm"></param>
        /// <returns>The fw context adapted to the entry</returns>
        private DispaFWCntxt pResumeFwCtx(WatchEntry itm)
        {
            // Builds the index, size, offset and database type one watched item needs in the core
            // device, and sets itm.ListType on the way, so callers must call it before switching
            // on ListType.
            byte DbType = 0;
            byte index = 0;
            UInt16 offset = 0;
            byte length = 0;

            // Returns null when the item has no firmware context; the callers in this class test
            // for that before calling.
            if (((ISimulableItem)itm.SimOutput).GetFWContext() == null)
                return null;

            eFWDBType dbtype;
            FWContext item = ((ISimulableItem)itm.SimOutput).GetFWContext();

            // A Common Type means a variable or an object; otherwise the type info is tried as a
            // SignalType.
            Type tpeType = ((ISimulableItem)(itm.SimOutput)).GetTypeInfo() as Type;
            if (tpeType != null)//this is a variable or an object
            {
                // For objects the context's BaseIndex goes into the first field of the result,
                // together with the descriptor's offset, size and database type.
                if (item is FWObjectItemDesc)
                {
                    itm.ListType = eListableType.Object;
                    offset = ((FWObjectItemDesc)item).Offset;
                    // Convert.ToByte throws OverflowException for sizes above 255.
                    length = Convert.ToByte(((FWObjectItemDesc)item).Size);
                    dbtype = ((FWObjectItemDesc)item).DBType;
                    DbType = Convert.ToByte(item.BaseIndex);
                    return new DispaFWCntxt(DbType, length, offset, dbtype);
                }
                else
                {
                    // Variables take their length from the type and their index from BaseIndex,
                    // both narrowed to byte.
                    itm.ListType = eListableType.Variable;
                    length = Convert.ToByte(tpeType.Length);
                    index = Convert.ToByte(item.BaseIndex);


                    return new DispaFWCntxt(index, length);
                }
            }
            else//is always a signal
            {
                // Signal length is fixed by kind: an AnalogType signal is 4 bytes, any other
                // signal is 1 byte.
                SignalType tpeSignal = ((ISimulableItem)(itm.SimOutput)).GetTypeInfo() as SignalType;
                if (tpeSignal != null)
                {
                    index = Convert.ToByte(item.BaseIndex);
                    itm.ListType = eListableType.Signal;
                    // as gives null for a non-analog signal and null is never AnalogType, so this
                    // is true exactly when the signal is analog.
                    if ((tpeSignal as AnalogType) is AnalogType)
                        length = 4;// of a DWORD
                    else
                        length = 1;
                }
                else
                {
                    // Type info that is neither kind is still marked Signal, with index and length
                    // left at 0.
                    itm.ListType = eListableType.Signal;
                }

                return new DispaFWCntxt(index, length);
            }
        }

        /// <summary>
        ///This is the spool that eats the WatchList
        /// </summary>
        private void pSpoolWatchList()
        {
            // Runs only when the list has been marked changed; this method never clears the flag
            // itself.
            if (this.moWatchList.Changed) //this could be done also with a mutex
            {
                bool bReturn = false;
                // All watch entries go to core device 0.
                CoreDevice ocd = moCoreDevices.Item(0);
                // Holds the list's read mutex for the whole pass; it is released after the loop in
                // every path.
                this.moWatchList.wlReadMtx.WaitOne();
                foreach (WatchEntry itm in moWatchList)
                {
                    bReturn = false;
                    #region WatchList

                    // Each entry moves forward one state per pass: DispatchableSAS and
                    // Dispatchable become Dispatched, Removable becomes Removed, and Removed
                    // entries are cleared from the list.
                    switch (itm.State)
                    {
                        // Registered through InstantValueOnRun, like a running instant read.
                        case eListEntryState.DispatchableSAS://stop and watch
                            InstantValueRunTimeOrNot(false, ref ocd, itm);
                            itm.State = eListEntryState.Dispatched;
                            break;

                        // An entry with no firmware context is left Dispatchable and is tried
                        // again on the next pass.
                        case eListEntryState.Dispatchable://running state
                            if (((ISimulableItem)itm.SimOutput).GetFWContext() == null)
                                break;
                            FWContext item = ((ISimulableItem)itm.SimOutput).GetFWContext();
                            // Also sets itm.ListType, which the inner switch reads.
                            DispaFWCntxt cntxt = pResumeFwCtx(itm);
                            #region Typpe Of List
                            switch (itm.ListType)
                            {
                                case eListableType.Signal:
                                    HwOutputEntry ioWatchEntry;


                                    if (item is FWSignalDesc)
                                    {
                                        ioWatchEntry = new HwOutputEntry(cntxt.Index, (uint)cntxt.Size);
                                    }
                                    else
                                    {
                                        FW_XTXP_SignalDesc fwXTXP = (FW_XTXP_SignalDesc)item;
                                        ioWatchEntry = new XTXPOutputEntry(cntxt.Index, (uint)cntxt.Size,
                                                                           (byte)(fwXTXP.XTXP_Address),
                                                                           (ushort)(fwXTXP.Channel_Address));
                                    }

                                    // Kept in OutputObj so the Removable case and
                                    // ClearRemovableFromWatchList can take it out of the device
                                    // list later.
                                    itm.OutputObj = ioWatchEntry;
                                    ioWatchEntry.Priority = ePriority.Normal;
                                    // Each add to a device watch list is guarded by that list's
                                    // own mutex.
                                    ocd.HwWatchList.mtWatchListMtx.WaitOne();
                                    ocd.HwWatchList.Add(ioWatchEntry);
                                    ocd.HwWatchList.mtWatchListMtx.ReleaseMutex();
                                    break;

                                case eListableType.Variable:
                                    OutputEntry varWatchEntry;
                                    varWatchEntry = new OutputEntry(cntxt.Index, (UInt16)cntxt.Size);
                                    itm.OutputObj = varWatchEntry;
                                    varWatchEntry.Priority = ePriority.Normal;
                                    ocd.WatchList.mtWatchListMtx.WaitOne();
                                    ocd.WatchList.Add(varWatchEntry);
                                    ocd.WatchList.mtWatchListMtx.ReleaseMutex();
                                    break;
                                case eListableType.Object:
                                    ObjOutWritableEntry objWatchEntry = new ObjOutWritableEntry( cntxt.Index, 
                                                                                                cntxt.Offset, 
                                                                                                (ushort)cntxt.Size,
                                                                                                cntxt.DBType
                                                                                               );
                                    itm.OutputObj = objWatchEntry;
                                    objWatchEntry.Priority = ePriority.Normal; 
                                    ocd.WatchList.mtWatchListMtx.WaitOne();
                                    ocd.WatchList.Add(objWatchEntry);
                                    ocd.WatchList.mtWatchListMtx.ReleaseMutex();
                                    break;
                            }
                            #endregion
                            // Marked Dispatched only after the device entry has been added.
                            itm.State = eListEntryState.Dispatched;
                            break;

                        // Signals and variables are removed from the device list that OutputObj
                        // was added to; objects are only marked Removed.
                        case eListEntryState.Removable://If user has stopped monitoring
                            switch (itm.ListType)
                            {
                                case eListableType.Signal:
                                    ocd.HwWatchList.mtWatchListMtx.WaitOne();
                                    ocd.HwWatchList.Remove(itm.OutputObj);
                                    ocd.HwWatchList.mtWatchListMtx.ReleaseMutex();
                                    break;

                                case eListableType.Variable:
                                    ocd.WatchList.mtWatchListMtx.WaitOne();
                                    ocd.WatchList.Remove(itm.OutputObj);
                                    ocd.WatchList.mtWatchListMtx.ReleaseMutex();
                                    break;
                                case eListableType.Object:
                                    break;
                            }
                            itm.State = eListEntryState.Removed;
                            // Keeps the list flagged so the next pass turns this Removed entry
                            // into a ClearThis.
                            this.moWatchList.Changed = true;
                            break;

                        // ClearThis changes the list being enumerated, so the pass ends here;
                        // entries after it wait for a later pass.
                        case eListEntryState.Removed: //After a stop callback is arrived
                            this.moWatchList.ClearThis(itm);
                            bReturn = true;
                            break;
                    }

                    #endregion
                    if (bReturn)
                        break;
                }
                //RELEASE the wlReadMtx mutex because the structure is already changed
                this.moWatchList.wlReadMtx.ReleaseMutex();
            }

        }

        /// <summary>
        /// This is the running thread, it does the "ping" for all the configured devices.
        /// If there is a event (i.e the List is changed) it fires OnNotifyChangeToDSP.
        /// If there is no events it loops waiting for a signal to arrive from the QueueThread.
        /// </summary>
        private void pWatchListMng()
        {
            // The worker's loop runs on the thread created in the constructor and returns only on
            // DispClose.
            while (true)
            {

                // The 1 ms sleep paces every non-stopped pass; the stop branch suspends instead.
                if (State != eDispatcherState.DispStop)
                    Thread.Sleep(1);

                switch (this.State)
                {
                    // Ending here is what lets Dispose's Join return.
                    case eDispatcherState.DispClose:
                        return;

                    // Re-sends SimStop to all devices on each pass through this branch, waits
                    // until each reports stopped or offline, then suspends until pExecute or
                    // Dispose resumes it.
                    case eDispatcherState.DispStop:
                        foreach (CoreDevice cd in this.moCoreDevices)
                        {
                            cd.Execute(eCommand.SimStop);
                        }

                        pPickUpCorDevState(eCoreDeviceState.CorDevStop | eCoreDeviceState.CorDevOffLine);
                        // After resuming, the loop reads State again, so whatever state was set
                        // before the resume is handled next.
                        suspenderWatchList.Suspend();
                        break;

                    // In run mode each pass flushes pending writes and then spools watch-list
                    // changes, writes first.
                    case eDispatcherState.DispRun:
                    case eDispatcherState.DispStep:
                        this.pEmptyWriteList();
                        this.pSpoolWatchList();
                        // A step state lasts one pass and then becomes DispStop, which the spin in
                        // pExecute waits for.
                        if (State == eDispatcherState.DispStep)
                            State = eDispatcherState.DispStop;
                        break;

                    // Writes and watches are handed to device 0 before the devices get SimRun, so
                    // they are already queued when the devices start.
                    case eDispatcherState.DispInitRun:
                        pEmptyWriteList();
                        pSpoolWatchList();

                        // Run is sent to every device without waiting for a reported state, unlike
                        // stop and step.
                        foreach (CoreDevice cd in this.moCoreDevices)
                        {
                            cd.Execute(eCommand.SimRun);
                        }
                        //cambio stato
                        State = eDispatcherState.DispRun;
                        break;

                    // Steps once: flush, spool, step every device, then wait below before moving
                    // to DispStep.
                    case eDispatcherState.DispInitStep:
                        pEmptyWriteList();
                        pSpoolWatchList();

                        foreach (CoreDevice cd in this.moCoreDevices)
                        {
                            cd.Execute(eCommand.SimStep);
                        }

                        // Waits until every device reports stopped or offline, meaning the step
                        // has finished.
                        pPickUpCorDevState(eCoreDeviceState.CorDevStop | eCoreDeviceState.CorDevOffLine);

                        // DispStep makes the next pass flush and spool once more and then set
                        // DispStop.
                        State = eDispatcherState.DispStep;
                        break;
                }

            }			//END WHILE
        }

        /// <summary>
        /// This is the procedure of writing the value in the inputs
        /// </summary>
        private void pEmptyWriteList()
        {
            // rbuf holds the raw bytes built for the current entry and is replaced per entry.
            byte[] rbuf = null;

            byte simpleOffset = 0;
            Int16 extOffset = 0;

            // All writes go to core device 0.
            CoreDevice ocd = moCoreDevices.Item(0);
            // Takes the dispatcher write-list mutex, then the device's variable and hardware write
            // mutexes; they are released in reverse order after the try.
            moWriteList.wlWriteMtx.WaitOne();
            ocd.WriteList.mtWriteMtx.WaitOne();
            ocd.HwWriteList.mtWriteMtx.WaitOne();
            // Any exception is caught and printed, so control always reaches the mutex releases
            // below.
            try
            {
                //Now we scan through the writelist and execute what we find
                foreach (WriteEntry itm in moWriteList)
                {
                    // Written entries are skipped, so each input is handed over once; it stays in
                    // moWriteList until oCoreDev_ObjProcWriteDone removes it.
                    if (itm.State == eWriteState.Unwritten)
                    {
                        // Inputs with no firmware context stay Unwritten and are retried on every
                        // pass.
                        if (itm.simInp.GetFWContext() == null)
                            continue;
                        FWContext item = itm.simInp.GetFWContext();

                        // The descriptor type picks the target: variables go to the device
                        // WriteList, and plain and XTXP signals go to HwWriteList.
                        if (item is FWVariableDesc)
                        {
                            FWVariableDesc desc = (FWVariableDesc)item;
                            if (itm.simInp.GetTypeInfo() is IStructType)
                                rbuf = Converter.ValueToRaw((IType)(itm.simInp.GetTypeInfo()), (IValue)itm.simInp.GetValue(), false);
                            else
                                rbuf = Converter.ValueToRaw((IType)(itm.simInp.GetTypeInfo()), (IValue)itm.simInp.GetValue(), false);

                            // The entry carries BaseIndex, the variable type and the raw bytes; it
                            // is kept in InputObj so a later write-done callback can be matched to
                            // it.
                            InputEntry simpleWrE = new InputEntry(((FWContext)desc).BaseIndex, desc.VarType, rbuf);
                            itm.InputObj = simpleWrE;
                            itm.State = eWriteState.Written;
                            ocd.WriteList.Add(simpleWrE);
                        }
                        else if (item is FWSignalDesc) //it's a FWSignalDesc
                        {
                            // Plain hardware signals are encoded with HwIoConverter using false
                            // for its last argument.
                            FWSignalDesc desc = (FWSignalDesc)item;
                            IType tpe = itm.simInp.GetTypeInfo();
                            rbuf = HwIoConverter.ValueToRaw(itm.simInp.GetTypeInfo(), itm.simInp.GetValue(), false);
                            HwInputEntry hwWrE = new HwInputEntry(((FWContext)desc).BaseIndex, desc.PortType, rbuf);
                            itm.InputObj = hwWrE;
                            itm.State = eWriteState.Written;
                            ocd.HwWriteList.Add(hwWrE);
                        }
                        else if (item is FW_XTXP_SignalDesc)//it's a FW_XTXP_SignalDesc
                        {
                            FW_XTXP_SignalDesc desc = (FW_XTXP_SignalDesc)item;
                            // XTXP signals are encoded with true for the last argument, and the
                            // XTXP address and channel address go into the entry as offsets.
                            rbuf = HwIoConverter.ValueToRaw(itm.simInp.GetTypeInfo(), itm.simInp.GetValue(), true);
                            simpleOffset = desc.XTXP_Address;
                            extOffset = (Int16)desc.Channel_Address;
                            // The channel address is narrowed to Int16 for the extended offset.
                            XTXPInputEntry wrEXTXP = new XTXPInputEntry(((FWContext)desc).BaseIndex, desc.PortType, rbuf, simpleOffset, extOffset);

                            ocd.HwWriteList.Add(wrEXTXP);
                            itm.InputObj = wrEXTXP;
                            itm.State = eWriteState.Written;
                        }
                        else if (item is FWObjectItemDesc)//it's a FWObjectItemDesc
                        {
                            // Object items get their raw bytes here, but no entry is built, no
                            // list is changed and the state stays Unwritten.
                            FWObjectItemDesc desc = (FWObjectItemDesc)item;
                            rbuf = HwIoConverter.ValueToRaw(itm.simInp.GetTypeInfo(), itm.simInp.GetValue(), false);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // Only the message is printed; the entries not yet processed wait for the next
                // pass.
                Debug.Print(ex.Message);
            }
            //Exit the procedure, we must release the locked mutex

            ocd.HwWriteList.mtWriteMtx.ReleaseMutex();
            // Released in the reverse of the acquisition order above.
            ocd.WriteList.mtWriteMtx.ReleaseMutex();
            moWriteList.wlWriteMtx.ReleaseMutex();
        }

        /// <summary>
        /// Finds the sender's position in moCoreDevices and raises CoreDeviceClockTick with that
        /// device's TimeOrig and index; a device not in the list is ignored.
        /// </summary>
        private void oCoreDev_ClockTick(CoreDevice cd)
        {
            // -1 means the device was not found.
            int idx = -1;
            for (int n = 0; n < moCoreDevices.Count; n++)
                if (moCoreDevices.Item(n) == cd)
                {
                    idx = n;
                    break;
                }
            if (idx != -1)
            {
                // Inform of new clock tick.
                CoreDeviceClockTick(moCoreDevices.Item(idx).TimeOrig, idx);
            }
        }

        /// <summary>
        /// Removes the dispatcher write entry matched to the input the device has finished with; -1
        /// from GetByInputbase means no match, and nothing is removed.
        /// </summary>
        private void oCoreDev_ObjProcWriteDone(CoreDevice cd, InputBase ib)
        {
            int idx = WriteList.GetByInputbase(ib);
            if(idx != -1)
            {
                WriteList.RemoveAt(idx);
            }
        }
        #endregion
    }
}
