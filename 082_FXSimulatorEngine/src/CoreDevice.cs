/*
 * Simulates a controller by driving a native engine through PI_CoreDeviceAPI and a handle, using
 * two foreground worker threads. The object thread runs every TimeSlice ms: it pushes the
 * simulated clock, drains queued variable writes, runs the object-processing command, polls the
 * variable watch list and resyncs the clock. The hardware thread runs every TimeSlice/5 ms and
 * does the same for hardware inputs and outputs. Execute starts, resumes or stops both threads by
 * changing the shared state flags, which each thread tests at the end of its cycle before parking
 * on its suspender. Clients queue writes and watch entries in four mutex-guarded lists and get
 * results through events raised on the worker threads, and Dispose closes everything down.
 */
using System;
using System.Collections.Generic;

using JALBERIO.FX;
using System.Threading;
using JALBERIO.Common.Threading;

namespace FXSimulatorEngine
{
    public class CoreDevice : IDisposable
    {
        // EVENTS
        public event dlgWatchListUpdating ChangeWatchList;
        // CLOCK TICK
        public event ClockUpdate ClockTick;
        /// <summary>
        /// Raised on a worker thread once for each entry after it is sent to the engine and before
        /// it is removed, with that write list's mutex still held.
        /// </summary>
        public event WriteDoneHandler ObjProcWriteDone;

        #region Private Fields

        /// <summary>
        /// Built from the constructor arguments and passed by reference to OE_Configure right after
        /// the handle is created.
        /// </summary>
        private DEV_CFG poDevCfg;
        private bool disposed = false;
        /// <summary>
        /// Engine handle from OE_Initialize. Every PI_CoreDeviceAPI call in the class takes it, and
        /// OE_Terminate releases it in Dispose.
        /// </summary>
        private ushort handle;
        /// <summary>
        /// Created in the constructor but first started by SimStep or SimRun. A Thread can be
        /// started only once, so later commands resume it through its suspender instead.
        /// </summary>
        private Thread mthObjProcThd;
        /// <summary>
        /// Bytes decoded from the hex text given to LoadApplication, kept after being passed to the
        /// engine.
        /// </summary>
        private byte[] maAppStream;
        /// <summary>
        /// Hardware thread, started and resumed together with the object thread.
        /// </summary>
        private Thread mthHwIoThd;
        /// <summary>
        /// Variable and object-area entries polled by pWatchListWatcher on the object thread;
        /// clients add to the list under its mtWatchListMtx.
        /// </summary>
        private OutputEntries moWatchList;
        /// <summary>
        /// Variable writes queued by clients and drained in order by pWriteValues on each object
        /// cycle.
        /// </summary>
        private InputEntries moWriteList;
        /// <summary>
        /// Hardware output entries polled by pWatchListHwWatcher on the hardware thread.
        /// </summary>
        private HwOutputEntries moHwWatchList;
        /// <summary>
        /// Hardware input writes drained by pHwWriteValue on each hardware cycle.
        /// </summary>
        private HwInputEntries moHwWriteList;
        /// <summary>
        /// Bit flags for the run state. Writes go through the locked setter or pUpdateState, while
        /// reads through the getter take no lock.
        /// </summary>
        private eCoreDeviceState moCorDevState;
        private ReaderWriterLock rwlState;
        /// <summary>
        /// Simulated controller clock. It is set through TimeOrig before the first run, then
        /// advanced or resynced by the object thread on every cycle.
        /// </summary>
        private DateTime moDateTime;
        /// <summary>
        /// Object cycle period in milliseconds. The hardware thread sleeps a fifth of it, so the
        /// default 500 gives 100 ms hardware cycles. Both loops read it before each sleep, so a
        /// change takes effect on the next cycle.
        /// </summary>
        public int TimeSlice;

        /// <summary>
        /// One suspender per worker. A thread calls Suspend when it sees Stopping, and Execute or
        /// Dispose calls Resume to let it continue.
        /// </summary>
        private SuspendRequestor suspenderObjProc = new SuspendRequestor();
        private SuspendRequestor suspenderHwIo = new SuspendRequestor();
        #endregion Private Fields


        /// <summary>
        /// Start time of the simulated clock. The setter ignores the value once the state has left
        /// CorDevNone, so it has to be set before the first SimStep or SimRun.
        /// </summary>
        public DateTime TimeOrig
        {
            get { return moDateTime; }
            set { if (moCorDevState == eCoreDeviceState.CorDevNone) moDateTime = value; }
        }

        public HwOutputEntries HwWatchList
        {
            get { return moHwWatchList; }
        }

        public HwInputEntries HwWriteList
        {
            get { return moHwWriteList; }
        }

        /// <summary>
        /// Input list
        /// </summary>
        public InputEntries WriteList
        {
            get { return moWriteList; }
        }

        /// <summary>
        /// Output list
        /// </summary>
        public OutputEntries WatchList
        {
            get { return moWatchList; }
        }

        /// <summary>
        /// Assigning replaces every flag at once, so setting CorDevRun also clears any Stopping or
        /// Stopped bits.
        /// </summary>
        public eCoreDeviceState CorDevState
        {
            get { return moCorDevState; }
            set
            {
                // Writes are serialised by the writer lock. Compound flag updates go through
                // pUpdateState, which reads and writes under the same lock.
                rwlState.AcquireWriterLock(-1);
                moCorDevState = value;
                rwlState.ReleaseWriterLock();
            }
        }

        /// <summary>
        /// Sets and clears flags in one locked read-modify-write. For example, from Stopping,
        /// setting ObjStopped gives Stopping|ObjStopped, and a later call that clears Stopping
        /// leaves ObjStopped. Because the clear mask is applied last, it wins when a flag appears
        /// in both masks.
        /// </summary>
        private void pUpdateState(eCoreDeviceState setFlags, eCoreDeviceState clearFlags)
        {
            rwlState.AcquireWriterLock(-1);
            moCorDevState = (moCorDevState | setFlags) & ~clearFlags;
            rwlState.ReleaseWriterLock();
        }
        /// <summary>
        /// Constructor
        /// </summary>
        public CoreDevice( int cdb, 
                                int ddb,
                                int sdb, 
                                byte nDIs, 
                                byte nDOs, 
                                byte nAIs, 
                                byte nAOs, 
                                byte maxNumObjs, 
                                byte failRel)
        {
            // The handle must exist before pConfigure, which passes it to OE_Configure.
            handle = PI_CoreDeviceAPI.OE_Initialize();
            poDevCfg = new DEV_CFG(cdb, ddb, sdb, nDIs, nDOs, nAIs, nAOs, maxNumObjs, failRel);
            pConfigure(ref poDevCfg);
            rwlState = new ReaderWriterLock ();
            moWriteList = new InputEntries();
            moWatchList = new OutputEntries();
            moHwWriteList = new HwInputEntries();
            moHwWatchList = new HwOutputEntries() ;
            // Because these are foreground threads, the process does not exit while either loop is
            // running; only the close flag set in Dispose ends them.
            mthObjProcThd = new Thread(new ThreadStart(pObjProcess));
            mthObjProcThd.IsBackground = false;
            mthObjProcThd.Name = "Thread_ObjectProcessor";
            mthHwIoThd = new Thread(new ThreadStart(pHwIoProcess));
            mthHwIoThd.IsBackground = false;
            mthHwIoThd.Name = "Thread_HwProcessor";
            // Starts in CorDevNone, the only state in which TimeOrig accepts a value.
            CorDevState = eCoreDeviceState.CorDevNone;
            TimeSlice = 500;
	        moDateTime = new DateTime(0) ;
        }

        #region IDisposable Members

        /// <summary>
        /// Casts the legacy command to int and returns the engine's result code unchanged.
        /// </summary>
        private int pExecute(eLegacyCmd cmd)
        {
            return PI_CoreDeviceAPI.OE_Command(handle, (int)cmd);
        }

        private int pConfigure(ref DEV_CFG dev)
        {
            return PI_CoreDeviceAPI.OE_Configure(handle, ref dev);
        }

        /// <summary>
        /// Converts the engine clock, which counts whole seconds from WIN32DATEORIG, to a DateTime
        /// and shifts it by moFuse hours. For example, a return of 3600 with moFuse 9 gives
        /// WIN32DATEORIG plus 10 hours.
        /// </summary>
        private DateTime pGetTimeStamp(int moFuse) 
        {
            Int64 DeviceTime;

            // A second is 10,000,000 ticks of 100 ns each.
            DeviceTime = PI_CoreDeviceAPI.OE_GetTimeStamp(handle) * 10000000 + PI_CoreDeviceAPI.WIN32DATEORIG.Ticks;
            DateTime theTime = new DateTime(DeviceTime); 
            return theTime.AddHours(moFuse);
        }

        /// <summary>
        /// Inverse of pGetTimeStamp: it removes moFuse hours, counts ticks from WIN32DATEORIG and
        /// sends whole seconds. A time before the origin returns -1 without calling the engine.
        /// </summary>
        private int pSetTimeStamp(DateTime DatTime, int moFuse)
        {
            DateTime theTimeValue = DatTime.Subtract(new TimeSpan(moFuse, 0, 0));
            Int64 u64TimeStamp = theTimeValue.Ticks - PI_CoreDeviceAPI.WIN32DATEORIG.Ticks;

            if (u64TimeStamp < 0)
            {
                return -1;
            }
            else
            {
                // Integer division drops the sub-second part, so 25,000,000 ticks become 2
                // seconds.
                u64TimeStamp /= 10000000;
                return PI_CoreDeviceAPI.OE_SetTimeStamp(handle, u64TimeStamp);
            }
        }

        private int pSetVarValue(byte yType, UInt16 u16Number, byte[] rwbVal)
        {
            // no need to swap because they allow INT 4 bytes.
            return PI_CoreDeviceAPI.OE_SetVarValue(handle, yType, u16Number, rwbVal);
        }

        private int pGetVarValue(byte yType, UInt16 u16Number, byte[] rwbVal)
        {
            // no need to swap because they allow INT 4 bytes.
            return PI_CoreDeviceAPI.OE_GetVarValue(handle, yType, u16Number, rwbVal);
        }

        /// <summary>
        /// After the read, a G_INT buffer is overwritten in place with ExportManager.SwapBytes of
        /// itself, so callers holding rwbObjVal see the swapped bytes. Other types are returned as
        /// read.
        /// </summary>
        private int pGetObjectArea(byte yType, UInt16 u16Obj, UInt16 u16Offset, UInt16 u16Length, byte[] rwbObjVal)
        {
            int ret = (PI_CoreDeviceAPI.OE_GetObjectArea(handle, yType, u16Obj, u16Offset, u16Length, rwbObjVal));
            if (yType == (byte)eMonEntryType.G_INT)
            {
                ExportManager.SwapBytes(rwbObjVal).CopyTo(rwbObjVal, 0);
            }
            return ret;
        }

        private int pSetObjectArea(byte yType, UInt16 u16Obj, UInt16 u16Offset, UInt16 u16Length, byte[] rwbObjVal)
        {
            return PI_CoreDeviceAPI.OE_SetObjectArea(handle, yType, u16Obj, u16Offset, u16Length, rwbObjVal);
        }

        /// <summary>
        /// The caller builds the hardware type code passed here; the wrapper only adds the handle.
        /// </summary>
        private int pSetHWInputs(byte yType, UInt16 u16Number, byte[] rwbHwVal)
        {
            return PI_CoreDeviceAPI.OE_SetHWInputs(handle, yType, u16Number, rwbHwVal);
        }

        private int pGetHWOutputs(byte yType, UInt16 u16Number, byte[] rwbHwVal)
        {
            return PI_CoreDeviceAPI.OE_GetHWOutputs(handle, yType, u16Number, rwbHwVal);
        }

        #endregion

        #region Public Methods



        /// <summary>
        /// The lock serialises commands on this object. The object thread also comes through here
        /// for CMD_OBJPROC, so a command from a client waits for a running object-processing call,
        /// and the reverse.
        /// </summary>
        public JALBERIO.FX.eErrorCode Execute(eCommand command)
        {
            JALBERIO.FX.eErrorCode rv;
            lock (this)
            {
                switch (command)
                {
                    // This is the only command passed on to the engine; the simulation commands
                    // change only thread and state.
                    case JALBERIO.FX.eCommand.CMD_OBJPROC:
                        rv = (JALBERIO.FX.eErrorCode)pExecute(eLegacyCmd.CMD_OBJPROC);
                        break;
                    case JALBERIO.FX.eCommand.SimStep:
                        // The state becomes exactly CorDevStep. The object thread then runs one
                        // cycle, turns Step into Stopping and parks, while the hardware thread
                        // keeps cycling until it next sees Stopping.
                        CorDevState = eCoreDeviceState.CorDevStep;
                        // If neither thread is alive, this is the first run, and both are started
                        // together.
                        if (!mthObjProcThd.IsAlive && !mthHwIoThd.IsAlive)
                        {
                            mthObjProcThd.Start();
                            mthHwIoThd.Start();
                        }
                        else
                        {
                            suspenderObjProc.Resume();
                            suspenderHwIo.Resume();
                        }

                        rv = JALBERIO.FX.eErrorCode.ERR_NO;
                        break;
                    case JALBERIO.FX.eCommand.SimRun:
                        if (!mthObjProcThd.IsAlive && !mthHwIoThd.IsAlive)
                        {
                            mthObjProcThd.Start();
                            mthHwIoThd.Start();
                        }
                        else
                        {
                            // Resume is needed only after a stop, and only for a thread that has
                            // parked (or is parking): the other is still cycling, and a resume it
                            // does not wait for would let its next stop pass.
                            if ((CorDevState & eCoreDeviceState.CorDevObjStopped) != 0)
                                suspenderObjProc.Resume();
                            if ((CorDevState & eCoreDeviceState.CorDevHwStopped) != 0)
                                suspenderHwIo.Resume();
                        }
                        // Set after the resumes; this overwrites every flag, clearing the Stopped
                        // bits left by parked threads.
                        CorDevState = eCoreDeviceState.CorDevRun;
                        rv = JALBERIO.FX.eErrorCode.ERR_NO;
                        break;
                    case JALBERIO.FX.eCommand.SimStop:
                        // Replaces the state with Stopping unless that bit is already set, so a
                        // repeated stop changes nothing. Each thread finishes its current cycle
                        // before it sees the flag.
                        if ((CorDevState & eCoreDeviceState.CorDevStopping) == 0) CorDevState = eCoreDeviceState.CorDevStopping;
                        rv = JALBERIO.FX.eErrorCode.ERR_NO;
                        break;
                    default :
                        // Any other command is accepted without effect.
                        rv = eErrorCode.ERR_NO; //FX:TRG01-07
                        break;
                }

            }

            return rv;
        }

        /// <summary>
        /// Adds the entry under the same mutex the watcher threads hold for a whole polling pass,
        /// so it is never added while a list is being iterated.
        /// </summary>
        public void InstantValueOnRun(WatchListBase cbList, Outputbase oe)
        {
            //FX:GDS10-06
            cbList.mtWatchListMtx.WaitOne();
            cbList.AddHighPriority(oe);
            cbList.mtWatchListMtx.ReleaseMutex();
        }

        /// <summary>
        /// Reads one entry's value straight from the engine into its rwbVarValue and returns the
        /// engine result. It returns -1 when the state check fails or when the entry is none of the
        /// three handled types.
        /// </summary>
        public int InstantValueOnStop(Outputbase oe)
        {
            // Direct reads are allowed only when both threads are parked (Stop; the Stopping flag
            // stays set until they resume) or before the first run (None).
            if (((CorDevState & eCoreDeviceState.CorDevStop) != eCoreDeviceState.CorDevStop)
                && (CorDevState != eCoreDeviceState.CorDevNone))
            {
                return -1;
            }

            HwOutputEntry pHwOe;
            OutputEntry pOe;
            ObjOutWritableEntry pObjOe;
            int iApiResult;
            byte u8;

            // The casts are tried in order, so an entry matching several types takes the first
            // branch. The hardware type code is MEM_HwDiIn for a digital port and MEM_HwAiIn
            // otherwise.
            if (null != (pHwOe = oe as HwOutputEntry))
            {
                u8 = (byte)((pHwOe.PortType == ePortType.Digital)
                    ? (byte)eLegacyHwType.MEM_HwDiIn : (byte)eLegacyHwType.MEM_HwAiIn );
                iApiResult = pGetHWOutputs(u8, pHwOe.Index, pHwOe.rwbVarValue);
            }
            else if (null != (pOe = oe as OutputEntry))
            {
                iApiResult = pGetVarValue((byte)pOe.ItemType, pOe.Index, pOe.rwbVarValue);
            }
            else if (null != (pObjOe = oe as ObjOutWritableEntry))
            {
                iApiResult = pGetObjectArea((byte)pObjOe.FwType, pObjOe.Index, pObjOe.Offx, pObjOe.Size, pObjOe.rwbVarValue);
            }
            else
            {
                return -1;
            }

            return iApiResult;
        }

        /// <summary>
        /// Decodes hex text two characters per byte, so "0A1F" becomes {0x0A, 0x1F}, then passes
        /// the bytes and their count to the engine and returns its code. With an odd-length string,
        /// the last Substring throws before the engine is called.
        /// </summary>
        public eErrorCode LoadApplication(string App)
        {
            maAppStream = new byte[App.Length / 2];
            for (int i = 0; i < App.Length; i += 2)
            {
                maAppStream[i / 2] = System.Convert.ToByte(App.Substring(i, 2), 16);
            }
            eErrorCode rv = (eErrorCode)PI_CoreDeviceAPI.OE_LoadApplication(handle, (UInt16)maAppStream.Length, maAppStream);
            return rv;

        }

        #endregion

        #region IDisposable Members

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// The release work happens only on the managed path. Called from the finalizer, it leaves
        /// the threads and handle alone, and disposed is set either way so the work runs at most
        /// once.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (!this.disposed)
            {
                if (disposing)
                {
                    // Close is added with pUpdateState rather than assigned, so the other flags
                    // stay. Both loops test it at the top of each pass and again right after their
                    // sleep.
                    pUpdateState(eCoreDeviceState.CorDevClose, 0);
                    suspenderHwIo.Resume();
                    suspenderObjProc .Resume();
                    // A further Resume is issued to each thread whose Stopped flag shows it
                    // parked.
                    if ((CorDevState & eCoreDeviceState.CorDevHwStopped) != 0) suspenderHwIo .Resume(); 
                    if ((CorDevState & eCoreDeviceState.CorDevObjStopped) != 0) suspenderObjProc .Resume(); 

                    // Spins until both threads have left their loops. OE_Terminate must not run
                    // while a cycle may still call into the handle.
                    do
                    {
                    } while (mthObjProcThd.IsAlive || mthHwIoThd.IsAlive);
                    // Reached only after both loops have exited and set their off-line flags.
                    PI_CoreDeviceAPI.OE_Terminate(handle);
                }
            }
            disposed = true;
        }

        #endregion

        /// <summary>
        /// The finalizer calls Dispose(false), which neither stops the threads nor terminates the
        /// handle.
        /// </summary>
        ~CoreDevice()
        {
            Dispose(false);
        }

        #region Cyclic Task

        #region HW IO

        /// <summary>
        /// Each hardware cycle writes queued inputs, runs CMD_HWPROC, then reads outputs. Stopping
        /// is tested last, so a stop that arrives mid-cycle still lets that cycle's outputs be
        /// reported.
        /// </summary>
        private void pHwIoProcess()
        {
            while ((CorDevState & eCoreDeviceState.CorDevClose ) == 0)               //Closeが立つまで一定時間ごとに処理を実行する。
            {
                // Integer division gives a 100 ms sleep for a 500 ms TimeSlice, and a 0 ms sleep
                // for any TimeSlice below 5.
                Thread.Sleep(TimeSlice / 5);
                // A close that comes during the pause ends the loop before the cycle uses the handle.
                if ((CorDevState & eCoreDeviceState.CorDevClose) != 0) break;
                //Inputの更新
                pHwWriteValue();
                //ObjectProcessor Command
                pExecute(eLegacyCmd.CMD_HWPROC);
                //Watchlistの更新
                pWatchListHwWatcher();

                // After it wakes, a thread clears the shared Stopping bit. Because the bit is
                // shared, the first thread to resume clears it for the other one too.
                if ((CorDevState & eCoreDeviceState.CorDevStopping) != 0)
                {
                    pUpdateState(eCoreDeviceState.CorDevHwStopped, 0);
                    suspenderHwIo.Suspend();
                    pUpdateState(0, eCoreDeviceState.CorDevStopping);
                }
            }

            // Marks the hardware side off line once the close flag ends the loop.
            pUpdateState(eCoreDeviceState.CoreHwIoOffLine, 0);
        }
        #endregion

        #region ObjProc

        /// <summary>
        /// Computes the hour offset once, advances the clock by one slice and raises ClockTick
        /// before the first sleep. It then cycles until Close is set, parking after a step or a
        /// stop.
        /// </summary>
        private void pObjProcess()
        {

            DateTime NewDateTime;
            int Fuse;
            // Fuse is the absolute hour difference between moDateTime and its UTC conversion; for
            // example, 09:00 local and 00:00 UTC give 9. It stays fixed for the life of the thread
            // and is passed to both timestamp helpers.
            DateTime curTime = moDateTime.ToUniversalTime();
            Fuse = Math.Abs(curTime.Hour - moDateTime.Hour);
            //FUSE値の判定を行わない。
            NewDateTime = moDateTime = moDateTime.AddMilliseconds(TimeSlice);
            // ClockTick is invoked on the object thread, once before the loop and once per cycle.
            ClockTick(this);

            while ((CorDevState & eCoreDeviceState.CorDevClose ) == 0)               //Closeが立つまで一定時間ごとに処理を実行する。
            {
                Thread.Sleep(TimeSlice);                        //TimeSlice周期でこの中の処理が実行される
                if ((CorDevState & eCoreDeviceState.CorDevClose) != 0) break;
                // The clock is pushed before the writes and processing, so the whole cycle runs at
                // that time.
                pSetTimeStamp (moDateTime, Fuse);                   //Set Clock of Control Device

                //Inputの更新
                pWriteValues();                         //Write to DLL all items newly set or with changed value by client

                //ObjectProcessor Command
                Execute(eCommand.CMD_OBJPROC);

                //Watchlistの更新
                pWatchListWatcher();                    //Watch List of CoreDevice on Item status via <monitor item information> API call

                // STEPだったら STOPPINGに入れて、　STOPPINGだったら その処理をして　STOPにする。
                NewDateTime =  pGetTimeStamp(Fuse);             //Get Controller Clock
                
                // Raised after the engine clock is read but before moDateTime is advanced.
                ClockTick(this);
            	// If the engine clock and moDateTime differ by more than 10,000,000 ticks (1 s),
            	// the engine's time is adopted; otherwise moDateTime advances by TimeSlice. For
            	// example, an engine 5 s ahead replaces the clock, while a 0.5 s gap adds 500 ms.
            	// The engine clock only has whole-second resolution, so this tolerance keeps the
            	// millisecond steps from being truncated on every cycle.
            	if (Math.Abs(NewDateTime.Ticks - moDateTime.Ticks) > 10000000)
                    moDateTime = NewDateTime;
                else
                    moDateTime = moDateTime.AddMilliseconds(TimeSlice);

                // Exact equality: only a state that is purely Step becomes Stopping here, which
                // ends a single step after one object cycle.
                if (CorDevState == eCoreDeviceState.CorDevStep)
                    pUpdateState(eCoreDeviceState.CorDevStopping, eCoreDeviceState.CorDevStep);
                // Sets ObjStopped and parks. After Resume, it clears Stopping and carries on with
                // the next sleep.
                if ((CorDevState & eCoreDeviceState.CorDevStopping) != 0)
                {
                    pUpdateState(eCoreDeviceState.CorDevObjStopped, 0);
                    suspenderObjProc.Suspend() ;
                    pUpdateState(0, eCoreDeviceState.CorDevStopping);
                }
            }

            // Marks the object side off line once the close flag ends the loop.
            pUpdateState(eCoreDeviceState.CoreObjOffLine, 0);
        }
        #endregion
        #endregion

        #region WatchList Update

        /// <summary>
        /// Initialized and Normal entries are read and checked for change, and Fired entries are
        /// skipped. The first Firable entry is read, marked Fired and reported with
        /// HighPriorityItemFired, and the pass ends there without a NormalUpdated event. Otherwise
        /// NormalUpdated is raised when any entry changed or when the state is exactly Step.
        /// </summary>
        private void pWatchListHwWatcher()
        {
            int iApiResult;
            byte u8;
            bool blnRunningChanged = false;

            // The mutex is held for the whole pass, including the ChangeWatchList handlers, which
            // run on the hardware thread.
            moHwWatchList.mtWatchListMtx.WaitOne();
            {
                HwOutputEntry poOe;
                foreach (object itOe in moHwWatchList )
                {
                    poOe = (HwOutputEntry)itOe;
                    switch (poOe.Priority)
                    {
                        case ePriority.Initialized:
                        case ePriority.Normal:
                        {
                            XTXPOutputEntry poXtxpOutputEntry;
                            if (null != (poXtxpOutputEntry = poOe as XTXPOutputEntry))
                            {
                                // The Di/Ai type code is ORed with XTXP_Address shifted left four
                                // bits, so address 2 sets 0x20. Convert.ToByte throws
                                // OverflowException if the result exceeds 255.
                                u8 = Convert.ToByte(((poXtxpOutputEntry.PortType == ePortType.Digital)
                                                ? (byte)eLegacyHwType.MEM_XtxpDiIn : (byte)eLegacyHwType.MEM_XtxpAiIn)
                                                | 
                                                (poXtxpOutputEntry.XTXP_Address << 4));
                                iApiResult = pGetHWOutputs(u8,
                                                            poXtxpOutputEntry.Channel_Address,
                                                            poXtxpOutputEntry.rwbVarValue);
                            }
                            else
                            {
                                u8 = (byte)((poOe.PortType == ePortType.Digital)
                                                            ? (byte)eLegacyHwType.MEM_HwDiIn : (byte)eLegacyHwType.MEM_HwAiIn);
                                iApiResult = pGetHWOutputs(u8, poOe.Index, poOe.rwbVarValue);
                            }

                            // The first read of an Initialized entry always counts as a change, so
                            // its value is reported once even if IsChanged finds no difference.
                            if (poOe.Priority == ePriority.Initialized)
                            {
                                poOe.Priority = ePriority.Normal; //FX:TRG01-04
                                poOe.Changed = true; //FX:TRG01-05
                                poOe.IsChanged();
                                blnRunningChanged = true;
                            }
                            else
                            {
                                // IsChanged is evaluated first, so it runs for every Normal entry;
                                // the second test only avoids setting the flag again.
                                if (poOe.IsChanged() && !blnRunningChanged)
                                {
                                    blnRunningChanged = true;
                                }
                            }
                            break;
                        }

                        // Only the first Firable entry is handled in a pass; entries after it are
                        // not read until the next cycle.
                        case ePriority.Firable:
                        {
                            XTXPOutputEntry poXtxpOutputEntry;
                            if (null != (poXtxpOutputEntry = poOe as XTXPOutputEntry))
                            {
                                u8 = Convert.ToByte(((poXtxpOutputEntry.PortType == ePortType.Digital)
                                                ? (byte)eLegacyHwType.MEM_XtxpDiIn : (byte)eLegacyHwType.MEM_XtxpAiIn)
                                                |
                                                (poXtxpOutputEntry.XTXP_Address << 4));
                                iApiResult = pGetHWOutputs(u8,
                                                            poXtxpOutputEntry.Channel_Address,
                                                            poXtxpOutputEntry.rwbVarValue);
                            }
                            else
                            {
                                u8 = (byte)((poOe.PortType == ePortType.Digital)
                                                            ? (byte)eLegacyHwType.MEM_HwDiIn : (byte)eLegacyHwType.MEM_HwAiIn);
                                iApiResult = pGetHWOutputs(u8, poOe.Index, poOe.rwbVarValue);
                            }
                            poOe.IsChanged();
                            poOe.Changed = true; //FX:TRG01-05
                            poOe.Priority = ePriority.Fired;
                            ChangeWatchList(moHwWatchList, eWatchMode.HighPriorityItemFired);
                            // The mutex is released here because the return skips the release
                            // after the loop.
                            moHwWatchList.mtWatchListMtx.ReleaseMutex();
                            return;
                        }

                        case ePriority.Fired:
                            break;


                    }
                }

                // Step forces the update even with no change, so every single step reports its
                // result.
                if (blnRunningChanged || CorDevState == eCoreDeviceState.CorDevStep)
                {
                    ChangeWatchList(moHwWatchList, eWatchMode.NormalUpdated);
                }
            }
            moHwWatchList.mtWatchListMtx.ReleaseMutex();

           
        }

        //To refresh SCADA's WatchList, called from pObjProcess
        private void pWatchListWatcher()
        {
            int iApiResult;
            bool blnRunningChanged = false;

            //Get Var by <Monitor Item Information> interface API
            moWatchList.mtWatchListMtx.WaitOne();
            {
                Outputbase poOb;
                // Entries are read as OutputEntry through pGetVarValue or as ObjOutWritableEntry
                // through pGetObjectArea; entries of any other type are not read.
                foreach( object ItOut in moWatchList){
                    poOb = (Outputbase)ItOut;
                    switch (poOb.Priority)
                    {
                        case ePriority.Initialized:
                        case ePriority.Normal:
                        {
                            OutputEntry poOe;
                            if (null != (poOe = poOb as OutputEntry))
                            {
                                iApiResult = pGetVarValue((byte)poOe.ItemType, poOe.Index, poOe.rwbVarValue);

                                // As on the hardware side, an entry's first read always counts as
                                // a change.
                                if (poOb.Priority == ePriority.Initialized)
                                {
                                    poOe.Priority = ePriority.Normal; //FX:TRG01-04
                                    poOe.IsChanged(); //FX:TRG01-05
                                    blnRunningChanged = true;
                                    poOe.Changed = true; //FX:TRG01-05
                                }
                                else
                                {
                                    // IsChanged runs before the flag test, so every Normal entry
                                    // is checked.
                                    if (poOe.IsChanged() && !blnRunningChanged)
                                    {
                                        blnRunningChanged = true;
                                    }
                                }
                            }
                            else
                            {
                                ObjOutWritableEntry poOwe;
                                if (null != (poOwe = poOb as ObjOutWritableEntry))
                                {
                                    iApiResult = pGetObjectArea((byte)poOwe.FwType,
                                                                    poOwe.Index,
                                                                    poOwe.Offx,
                                                                    poOwe.Size,
                                                                    poOwe.rwbVarValue);

                                    if (poOb.Priority == ePriority.Initialized)
                                    {
                                        poOwe.Priority = ePriority.Normal; //FX:TRG01-04
                                        poOwe.IsChanged();
                                        blnRunningChanged = true; //FX:TRG01-05
                                        poOwe.Changed = true; //FX:TRG01-05
                                    }
                                    else
                                    {
                                        if (poOwe.IsChanged() && !blnRunningChanged)
                                        {
                                            blnRunningChanged = true;
                                        }
                                    }
                                }
                            }
                            break;
                        }

                        // The first Firable entry is reported and ends the pass, so the entries
                        // after it wait for the next cycle.
                        case ePriority.Firable:
                        {
                            OutputEntry poOe;
                            if (null != (poOe = poOb as OutputEntry))
                            {
                                iApiResult = pGetVarValue((byte)poOe.ItemType, poOe.Index, poOe.rwbVarValue);
                                //FX:TRG01-05
                                poOe.IsChanged();
                                poOe.Changed = true; //FX:TRG01-05
                                poOe.Priority = ePriority.Fired;
                                ChangeWatchList(moWatchList, eWatchMode.HighPriorityItemFired);
                            }
                            else
                            {
                                ObjOutWritableEntry poOwe;
                                if (null != (poOwe = poOb as ObjOutWritableEntry))
                                {
                                    iApiResult = pGetObjectArea((byte)poOwe.FwType,
                                                                    poOwe.Index,
                                                                    poOwe.Offx,
                                                                    poOwe.Size,
                                                                    poOwe.rwbVarValue);
                                    //FX:TRG01-05
                                    poOwe.IsChanged();
                                    poOwe.Changed = true; //FX:TRG01-05
                                    poOwe.Priority = ePriority.Fired;
                                    ChangeWatchList(moWatchList, eWatchMode.HighPriorityItemFired);
                                }
                            }

                            // Released here because the return skips the release at the end of the
                            // method.
                            moWatchList.mtWatchListMtx.ReleaseMutex();
                            return;
                        }

                        case ePriority.Fired:
                            break;
                    }
                }

                // A change is reported unless the state is exactly CorDevClose, and Step forces a
                // report even with no change.
                if ((blnRunningChanged &&(CorDevState != eCoreDeviceState.CorDevClose)) || (CorDevState == eCoreDeviceState.CorDevStep))
                {
                    ChangeWatchList(moWatchList, eWatchMode.NormalUpdated);
                }
            }
            moWatchList.mtWatchListMtx.ReleaseMutex();
        }
        #endregion

        #region SetValues
        /// <summary>
        /// Drains the queue in arrival order: the entry at index 0 is sent, ObjProcWriteDone is
        /// raised, and the entry is removed. The mutex is held until the list is empty, so
        /// producers wait for the drain to finish.
        /// </summary>
        private void pWriteValues()
        {
            moWriteList.mtWriteMtx.WaitOne();
            while (moWriteList.Count != 0)
            {
                //첫번째 Input을 가져와서 Set값을 전달한다.
                InputEntry curInput = (InputEntry)moWriteList.Item(0);
                int iApiResult = pSetVarValue((byte)curInput.VarType, curInput.Index, curInput.RawValue);
                ObjProcWriteDone(this, curInput);
                moWriteList.RemoveAt(0);
            }
            moWriteList.mtWriteMtx.ReleaseMutex();
        }

        /// <summary>
        /// Drains hardware writes the same way, sending each entry with a type code built from its
        /// port type.
        /// </summary>
        private void pHwWriteValue()
        {
            //FX:MIS07-01
            moHwWriteList.mtWriteMtx.WaitOne();
            while (moHwWriteList.Count != 0)
            {
                XTXPInputEntry poXtxpInputEntry;
                // XTXP entries are tested first and use Channel_Address. Other entries use Index
                // with the plain hardware Di/Ai output codes.
                if (null != (poXtxpInputEntry = moHwWriteList.Item(0) as XTXPInputEntry))
                {
                    // The type code is ORed with XTXP_Address shifted left four bits.
                    // Convert.ToByte throws OverflowException above 255.
                    byte u8 = Convert.ToByte(((poXtxpInputEntry.PortType == ePortType.Digital)
                                ? (byte)eLegacyHwType.MEM_XtxpDiOut : (byte)eLegacyHwType.MEM_XtxpAiOut)
                                |
                                (poXtxpInputEntry.XTXP_Address << 4));
                    int iApiResult = pSetHWInputs(u8, poXtxpInputEntry.Channel_Address, poXtxpInputEntry.RawValue);

                    ObjProcWriteDone(this, poXtxpInputEntry);
                }
                else
                {
                    // Any entry that is not XTXP is cast directly, so an entry of another type
                    // throws InvalidCastException here.
                    HwInputEntry curInput = (HwInputEntry)moHwWriteList.Item(0);
                    byte u8 = (byte)((curInput.PortType == ePortType.Digital)
                                ? (byte)eLegacyHwType.MEM_HwDiOut : (byte)eLegacyHwType.MEM_HwAiOut );
                    int iApiResult = pSetHWInputs(u8, curInput.Index, curInput.RawValue);

                    ObjProcWriteDone(this, curInput);
                }
                // The entry is removed only after its completion event has been raised.
                moHwWriteList.RemoveAt(0);
            }
            moHwWriteList.mtWriteMtx.ReleaseMutex();
            //FX:MIS07-01
        }
        #endregion
    }
}
