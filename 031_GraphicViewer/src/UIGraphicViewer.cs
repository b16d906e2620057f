using System;
using System.Diagnostics;
using System.Drawing;
using SoftwareFX.ChartFX;
using JALBERIO.Loggers;
using JALBERIO.Loggers.TimeFrameLogger;
using System.Threading;
using System.Collections;
using System.Reflection;
using System.Resources;

namespace GraphicViewer
{
    /// <summary>
    /// Draws the frames of one logging session as stacked panes, one series, pane and Y axis per
    /// track. Frames arrive on the session's thread, and chart changes are marshalled to the UI
    /// thread.
    /// </summary>
    public class UIGraphicViewer : IDisposable
    {
        #region Custom commands

        /// <summary>
        /// These values are used as toolbar command IDs. They must stay below miMenuCmdIdx (the
        /// toolbar length after InitBars), since Chart_UserCommand reads every larger ID as a
        /// per-track toggle.
        /// </summary>
        private enum CustomCommands
        {
            Load = 0,
            Save,
            VisibleTracks,
            Zoom,
            ZoomIn,
            ZoomOut,
            AxeXTick
        };

        #endregion

        #region Constants

        private const string COLOR_UNITS = "Red";
        private const string COLOR_PANE = "PeachPuff";
        private const string COLOR_NOTE = "LightYellow";
        private const string NAN = "NaN";
        private const string X_LABEL_FORMAT = "dd-MM-yy HH:mm:ss.fff";
        private const int REALTIME_BUFFERSIZE = 20;
        // Number of Time Ticks on a Graphic Area
        private const int REALTIME_TICKS_AREA = 5;
        // Track value reserved for Feasable Group view
        private const int FEASABLE_TRACK = 0xff;
        // Chart command showing the data table
        private const int CMD_DATA_EDITOR = 29455;

        #endregion

        #region Private fields

        // Menu indice for command (Zoom In/out, Visible Tracks, etc...)
        private int miMenuCmdIdx = -1;

        // Graphic Viewer object 
        // (VB.6 : FrmModalGraph), within this app (see Init())
        private UCLogviewer moUCLogViewer = null;

        #endregion

        #region Private fields

        // Minimum track visible in graphic viewer
        private int moMinTrackVisible = 1;
        // Maximum track visible in graphic viewer
        private int moMaxTrackVisible = 5;
        // X-Axe ticks steps
        private int moLabelStep = 1;
        // Time stamp Tick Counter
        private ulong moTickCounter = 0;
        // Period type between 2 datas on graphic
        // true = SAMPLE / false = TICK
        private bool moSampleOrTimeTick = true;

        // View range
        private double mViewMin;
        /// <summary>
        /// mViewStart and mViewEnd are the outer zoom bounds; mViewMin and mViewMax are the
        /// currently zoomed range inside them.
        /// </summary>
        private double mViewMax;
        private double mViewStart = double.NaN;
        private double mViewEnd;
        // Attached Logging Session
        private Session moSession;
        // Realtime data buffer
        private ArrayList mRealTimeBuffer;
        // Realtime data buffer maximum values per track
        private ArrayList mRealTimeBufferMax;
        // Realtime data buffer minimum values per track
        private ArrayList mRealTimeBufferMin;
        // Graphic viewer registration table
        private ArrayList iTrackRegister;
        // Graphic viewer shortcut table toward session track
        private int[] mUITracks;
        // Tracks number seen by graphic viewer
        private int mTrackCount = 0;
        // Mutex protecting real-time buffer
        private Mutex moRTBufferMtx;
        // Viewer name
        private string moName;
        // Current time tick
        private DateTime moDateTime;
        // Current time tick text label
        private string moTickerLegend;
        // Maximum seconds on X axe per zoom in zoom value
        private double _xMax = 50.0;

        #endregion

        #region Properties

        public UCLogviewer LogViewer
        {
            get { return moUCLogViewer; }
        }
        public Session Session
        {
            get { return moSession; }
        }

        public string Name
        {
            get { return moName; }
        }

        public int MaxTrackVisible
        {
            get { return moMaxTrackVisible; }
            set { moMaxTrackVisible = value; }
        }

        public int MinTrackVisible
        {
            get { return moMinTrackVisible; }
            set { moMinTrackVisible = value; }
        }

        public bool SampleOrTimeTick
        {
            get { return moSampleOrTimeTick; }
            set { moSampleOrTimeTick = value; }
        }

        // FrmModalGraph.xStep
        public int LabelStep
        {
            set
            {
                // Write-only. Every moLabelStep-th X point gets a label.
                moLabelStep = value;
                moUCLogViewer.Chart.AxisX.Step = moLabelStep;
                moUCLogViewer.Chart.AxisX.MinorStep = 1;
            }
        }

        public double XMin
        {
            get
            { return moUCLogViewer.Chart.AxisX.Min; }
            set
            { moUCLogViewer.Chart.AxisX.Min = value; }
        }

        public double XMax
        {
            get
            { return moUCLogViewer.Chart.AxisX.Max; }
            set
            {
                // _xMax also sets when UpdateGraph switches to scrolling and how many points stay
                // in view.
                _xMax = value;
                moUCLogViewer.Chart.AxisX.Max = value;
            }
        }
        #endregion

        #region Constructor

        // This constructor allow to provide a name
        public UIGraphicViewer(Session Session, bool bRealTime, string strName)
        : this(Session, bRealTime)
        {
            // Name is set only after the chained constructor has subscribed to NewTimeFrame, so a
            // frame arriving in between is filtered against a null name.
            moName = strName;
        }

        public UIGraphicViewer(Session Session, bool bRealTime)
        {
            moName = null;
            if (Session == null)
                throw new Exception("The graphic viewer needs a logging session,"
                    + " please!!!");
            // The mutex and the buffers must exist before Init(true), because ResetGraph waits on
            // the mutex and clears the buffers.
            moRTBufferMtx = new Mutex();
            moSession = Session;
            // (VB.6 : FrmModalGraph = New FrmModalGraph)
            moUCLogViewer = new UCLogviewer();
            // (VB.6 : FrmModalGraph.Logger = LSession) 
            moSession.NewTimeFrame +=
                new Session.NewTimeFrameEventHandler(moSession_NewTimeFrame);
            // (VB.6 : FrmModalGraph.LTracks = LSession.Tracks) 
            moSession.Tracks.Removed +=
                new Tracks.RemovedHandler(Tracks_Removed);
            // (VB.6 : FrmModalGraph_Unload)
            moUCLogViewer.Chart.UserCommand +=
                new CommandUIEventHandler(Chart_UserCommand);
            // Init local buffers
            mRealTimeBuffer = new ArrayList();
            mRealTimeBufferMax = new ArrayList();
            mRealTimeBufferMin = new ArrayList();
            iTrackRegister = new ArrayList();
            // InitBars must run before Init. It creates the Visible Tracks combo that ClearFXChart
            // empties and fixes the miMenuCmdIdx base that SetupTrack uses.
            InitBars();
            // The constructor always builds the viewer in real-time mode.
            Init(true);
        }

        ~UIGraphicViewer()
        {
            Dispose(false);
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        protected virtual void Dispose(bool Disposing)
        {
            // A new delegate on the same target and method compares equal, so -= removes the
            // handler added in the constructor. Handlers are only detached on explicit Dispose,
            // not from the finalizer.
            if (Disposing)
            {
                // To avoid receiving data when the 
                // graphic viewer is inconsistent
                moSession.NewTimeFrame -=
                    new Session.NewTimeFrameEventHandler(moSession_NewTimeFrame);
                // (VB.6 : FrmModalGraph_Unload) 
                moSession.Tracks.Removed -=
                    new Tracks.RemovedHandler(Tracks_Removed);
                // (VB.6 : FrmModalGraph_Unload)
                moUCLogViewer.Chart.UserCommand -=
                    new CommandUIEventHandler(Chart_UserCommand);
            }
        }
        #endregion
        #region Private methods

        private void moSession_NewTimeFrame(TimeFrame timeFrame)
        {
            // Indicates a new time frame
            bool bSame;
            // Time frame tick
            DateTime Stamp = timeFrame.TimeStamp;
            // Special case of a change in time-stamp for a graph
            bSame = (Stamp.Ticks == moDateTime.Ticks);
            // A new TimeFrame has been launched
            if (!bSame)
            {
                // Only a new timestamp advances moTickCounter and makes a new X point. A frame
                // with the same timestamp as the previous one updates the existing point through
                // FlushTrackRTVs(true).
                bSame = false; // Mark that we're adding frame
                moTickCounter++; // Tick counter incrementation
                moDateTime = timeFrame.TimeStamp; // Save new timestamp
            }
            else
                bSame = true; // A former frame has been opened

            // (VB.6 : SelectedIndex = 
            // InfoList(0).ItemData(Context4SlaveForm(0).iInfoListIdx))
            // If sample or tick based chart type
            if (moSampleOrTimeTick)
                // (VB.6 : UIChartFX(LGraphic).ChartData(, iGraphIdx) =
                // moTickCounter)
                moTickerLegend = moTickCounter.ToString();
            else
                // (VB.6 : UIChartFX(LGraphic).ChartData(, iGraphIdx) =
                // moDateTime)
                moTickerLegend = moDateTime.ToString();

            // Adding frame to relative graph series 
            foreach (Frame item in timeFrame.Frames)
            {
                GraphicTFAdd(item.Track, item.Value);
            }
            // (VB.6 : UCGraph1(0).UpdateDataGrid = True)
            // Reload TP => uiGraphicViewer.Update()
            // (VB.6 : UCGraph1(0).UpdateDataGrid = False)
            // Reload TP => uiGraphicViewer.Redraw()
            FlushTrackRTVs(bSame);
        }

        /// <summary>
        /// Stores one sample of a logged track in the real-time buffer. String.Compare treats two
        /// nulls as equal, so a viewer built without a name only accepts tracks whose Info is null.
        /// The logged track index must be below FEASABLE_TRACK (255), the length of mUITracks.
        /// </summary>
        private void GraphicTFAdd(int iLoggedTrackIndex, Object value)
        {
            // Iterator
            int i;
            // (VB.6 : Dim Trk As Tracks.Track)
            Track trk = moSession.Tracks[iLoggedTrackIndex];
            // (VB.6 : Dim iLogItfIdx As Short) item interface index
            // Used to retrieve item from Session world and link
            // the right series in the Graphic Viewer
            // (VB.6 : Dim tmpItem As Item)
            ILoggedItem loggedItem;
            // Main viewer object belonging to this graphic viewer
            // (VB.6 : UIChartFX(LGraphic))

            // (VB.6 : gblLoggerTracks.Item(LTr).Info = FrmModalGraph.Name)
            // Not our viewer name, quitting...
            if (String.Compare(trk.Info, Name) != 0)
                return;

            // (Setup gblLoggerTracks.Item(LTr).TmpItem = iChrtIdx
            // If logger track i has not been seen yet, init the flag
            if (mUITracks[iLoggedTrackIndex] == -1)
            {
                // (Setup i = gblLoggerTracks.Item(LTr).TmpItem = iChrtIdx)
                i = mUITracks[iLoggedTrackIndex] = mTrackCount;
                // Registering track to the logger track table
                iTrackRegister.Add(iLoggedTrackIndex);
            }
            else
                i = mUITracks[iLoggedTrackIndex];

            // (VB.6 : if (.HasEnumerates) Then ...
            // Has enumerate values ?
            if ((trk.HasEnums && value is JALBERIO.Common.Types.IEnumValue))
            {
                // Converts the enumerate into a numeric value
                value =
                    GetEnumIndex(trk,
                    ((value as JALBERIO.Common.Types.IEnumValue).ToNumeric()));
            }

            // Verify viewer buffers contain this track + 1 and extends
            // if needed 
            // /!\ HIGH IMPACT LINE OF CODE
            moRTBufferMtx.WaitOne();
            // The mutex is released before AddGraphTrack, which takes it again to append the
            // buffers and may Invoke onto the UI thread, so it is never held across that Invoke.
            // AddGraphTrack adds nothing for a logged index at or beyond Tracks.Count.
            if (i > (mTrackCount - 1))
            {
                moRTBufferMtx.ReleaseMutex();
                // Track unknown, registering it to the graphic viewer
                AddGraphTrack(i, iLoggedTrackIndex, false);
            }
            else
                moRTBufferMtx.ReleaseMutex();

            // (VB.6 : tmpItem = LSession.Data.Items.Item(trk.Item))
            loggedItem = trk.Item;


            // (VB.6 : ... buffers)
            RenewTrackRTV(i, value);
        }

        // A logger track has been removed: unregister it and rebuild the chart
        public void Tracks_Removed(int trackIndex)
        {
            // Any exception during the removal is only printed to debug output.
            try
            {
                // Removed track unknown by this viewer
                bool bUnknown = false;
                // Registered logger track index
                int iLoggedTrackIndex;
                // Iterator
                int i;

                // No track registered !
                if (mTrackCount == 0)
                    return;

                // -1 means the logged track was never shown by this viewer.
                bUnknown = (mUITracks[trackIndex] == -1);
                if (!bUnknown)
                {
                    // Unregister the track and its buffers
                    iTrackRegister.RemoveAt(mUITracks[trackIndex]);
                    // The three buffer lists and iTrackRegister are parallel and indexed by chart
                    // index, so the same position must be removed from each.
                    mRealTimeBuffer.RemoveAt(mUITracks[trackIndex]);
                    mRealTimeBufferMax.RemoveAt(mUITracks[trackIndex]);
                    mRealTimeBufferMin.RemoveAt(mUITracks[trackIndex]);
                }

                // Rebuild the shortcut table, shifting tracks after the removed one
                InitLoggerTracks();
                // Logged indices above the removed one drop by one so they keep matching session
                // positions, and each entry maps back to its chart index. Example: register [3, 7,
                // 9], track 7 removed, gives [3, 8] with mUITracks[3] = 0 and mUITracks[8] = 1.
                for (i = 0; i < iTrackRegister.Count; i++)
                {
                    iLoggedTrackIndex = (int)iTrackRegister[i];
                    if (iLoggedTrackIndex > trackIndex)
                    {
                        iTrackRegister[i] = (int)iTrackRegister[i] - 1;
                        iLoggedTrackIndex = (int)iTrackRegister[i];
                    }
                    mUITracks[iLoggedTrackIndex] = i;
                }

                // The chart is only rebuilt when the removed track was shown here; otherwise only
                // the index remapping above applies.
                if (!bUnknown)
                {
                    // Recreate the chart tracks
                    ClearFXChart();
                    // FromTrackDelete keeps the existing buffers, which were already shifted
                    // above. ClearFXChart set mTrackCount to 0, and this loop counts it back up.
                    for (i = 0; i < iTrackRegister.Count; i++)
                        AddGraphTrack(mUITracks[(int)iTrackRegister[i]],
                            (int)iTrackRegister[i], true);
                    FlushTrackRTVs(false);
                    moUCLogViewer.Chart.Refresh();
                }
            }
            catch (Exception ex)
            {
                Debug.Print(ex.Message);
            }
        }

        // Toolbar commands handler (zoom, ticks, visible tracks)
        private void Chart_UserCommand(object sender, CommandUIEventArgs e)
        {
            // Visible tracks count
            int iVisible;
            // Concerned serie index
            int serieIdx;
            // UI viewer main object
            Chart chart = moUCLogViewer.Chart;

            // Visible track sub command
            if (e.ID >= miMenuCmdIdx)
            {
                // Per-track toggles have IDs from miMenuCmdIdx upward (set in SetupTrack), so the
                // offset is the series index. Example: with miMenuCmdIdx 14, ID 16 toggles series
                // 2.
                serieIdx = e.ID - miMenuCmdIdx;
                iVisible = moUCLogViewer.VisibleTracks;
                // Strictly between the limits the toggle applies as clicked. At a limit the click
                // is undone, or the series is forced to the allowed state.
                if (iVisible > moMinTrackVisible && iVisible < moMaxTrackVisible)
                {
                    chart.Series[serieIdx].Visible = chart.ToolBarObj.Commands[e.ID].Checked;
                    chart.Panes[serieIdx].Title.Text = chart.Series[serieIdx].Visible ?
                        chart.Series[serieIdx].Legend : "";
                    chart.Panes[serieIdx].Proportion =
                        chart.ToolBarObj.Commands[e.ID].Checked ? 1 : 0;
                    chart.Axis[(int)chart.Series[serieIdx].YAxis].Visible =
                        chart.Series[serieIdx].Visible;
                }
                else
                {
                    // Minimum visible tracks reached
                    if (iVisible <= moMinTrackVisible)
                    {
                        // At the minimum, hiding is refused by re-checking the command, and a
                        // checked command forces its series to show.
                        if (!chart.ToolBarObj.Commands[e.ID].Checked)
                            chart.ToolBarObj.Commands[e.ID].Checked = true;
                        else
                        {
                            chart.Series[serieIdx].Visible = true;
                            chart.Panes[serieIdx].Proportion = 1;
                            chart.Axis[(int)chart.Series[serieIdx].YAxis].Visible = true;
                            chart.Panes[serieIdx].Title.Text = chart.Series[serieIdx].Legend;
                        }
                    }
                    // Maximum visible tracks reached
                    if (iVisible >= moMaxTrackVisible)
                    {
                        // At the maximum, showing is refused by unchecking the command, and an
                        // unchecked command forces its series to hide.
                        if (chart.ToolBarObj.Commands[e.ID].Checked)
                            chart.ToolBarObj.Commands[e.ID].Checked = false;
                        else
                        {
                            chart.Series[serieIdx].Visible = false;
                            chart.Panes[serieIdx].Proportion = 0;
                            chart.Axis[(int)chart.Series[serieIdx].YAxis].Visible = false;
                            chart.Panes[serieIdx].Title.Text = "";
                        }
                    }
                }
            }
            else
            {
                switch (e.ID)
                {
                    case (int)CustomCommands.ZoomIn:
                        ZoomX(ZoomMode.In);
                        break;
                    case (int)CustomCommands.ZoomOut:
                        ZoomX(ZoomMode.Out);
                        break;
                    case (int)CustomCommands.Zoom:
                        // Forces the next ZoomIn or ZoomOut to capture the bounds again.
                        mViewStart = double.NaN;
                        chart.Zoom =
                            chart.ToolBarObj.Commands[(int)CustomCommands.Zoom].Checked;
                        break;
                    case (int)CustomCommands.AxeXTick:
                        // Toggles the X legend between the tick counter (every point labelled) and
                        // timestamps (every 10th point labelled).
                        moSampleOrTimeTick = !moSampleOrTimeTick;
                        if (moSampleOrTimeTick)
                            LabelStep = 1;
                        else
                            LabelStep = 10;
                        break;
                }
            }
            // Every command reaching this handler is marked handled, including IDs that match no
            // case.
            e.Handled = true;
        }

        // Saves a new value for next UI redraw
        private void RenewTrackRTV(int trackIndex, Object value)
        {
            // The catch swallows every exception, so the release below is always reached.
            moRTBufferMtx.WaitOne();
            try
            {
                double val = 0.0;
                bool bInvalid = false;
                JALBERIO.Common.Types.INumericValue nval;

                // Enum samples arrive here as the boxed int from GetEnumIndex and take the
                // TryParse branch. A string that does not parse leaves val at 0 and is not flagged
                // invalid. A null value throws and is only printed, and the buffer keeps its
                // previous entry.
                if (mRealTimeBuffer != null)
                {
                    // (VB.6 : numeric : Setup? val = ?)
                    if (value is JALBERIO.Common.Types.INumericValue)
                    {
                        nval = ((JALBERIO.Common.Types.INumericValue)value);
                        val = nval.ToNumeric();
                        bInvalid = nval.IsInvalid;
                    }
                    else if (value is JALBERIO.Common.Types.IEnumValue)
                    {
                        val = (value as JALBERIO.Common.Types.IEnumValue).ToNumeric();
                    }
                    else
                        double.TryParse(value.ToString(), out val);
                    // NaN or invalid samples are stored as 0 with the invalid flag; UpdateGraph
                    // then writes 1e108 for them instead of the 0.
                    if (double.IsNaN(val)) bInvalid = true;
                    if (bInvalid) val = 0;
                    // Min and max are running extremes since the track was added. They start at
                    // 0.0 and invalid samples count as 0, so the range always includes 0. Example:
                    // a track reading 100 to 120 keeps min 0 and max 120.
                    if (((double)mRealTimeBufferMax[trackIndex]) < val)
                        mRealTimeBufferMax[trackIndex] = val;
                    if (((double)mRealTimeBufferMin[trackIndex]) > val)
                        mRealTimeBufferMin[trackIndex] = val;

                    // Insert the value in the viewer buffer
                    mRealTimeBuffer[trackIndex] = new GraphicValue(val, bInvalid);
                }
            }
            catch (Exception ex)
            { Debug.Print(ex.Message); }

            moRTBufferMtx.ReleaseMutex();
        }

        private void Init(Boolean Mode)
        {
            if (Mode)
                InitRealtime();
            else
                InitOffLine();
        }

        private void InitLoggerTracks()
        {
            // All 255 entries set to -1 mean no logged track is shown yet; valid logged indices
            // are 0 to 254.
            for (int i = 0; i < FEASABLE_TRACK; i++)
                mUITracks[i] = -1;
        }

        private void InitRealtime()
        {
            ResetGraph();
            moUCLogViewer.Chart.TypeMask |= ChartType.EvenSpacing;
            moUCLogViewer.Chart.TypeEx |= ChartTypeEx.Realtime;
            moUCLogViewer.Chart.Scrollable = false;
            // The X axis is fixed to 0.._xMax points until UpdateGraph turns scrolling on.
            moUCLogViewer.Chart.AxisX.AutoScale = false;
            // (VB.6 : UIChartFX(LGraphic).AxisX.LabelFont.Size = 6)
            moUCLogViewer.Chart.AxisX.Font = new Font("Arial", 6);
            // (VB.6 : UIChartFX(LGraphic).AxisX.Min = 0)
            moUCLogViewer.Chart.AxisX.Min = 0;
            // (VB.6 : UIChartFX(LGraphic).AxisX.Max = 50)
            moUCLogViewer.Chart.AxisX.Max = _xMax;
            // (VB.6 : UIChartFX(LGraphic).Zoom = False)
            moUCLogViewer.Chart.Zoom = false;
        }

        private void InitOffLine()
        {
        }

        private void ZoomX(ZoomMode mode)
        {
            // NaN in mViewStart means the outer zoom bounds are not captured yet; the Zoom command
            // resets it.
            if (double.IsNaN(mViewStart))
            {
                moUCLogViewer.Chart.AxisX.GetScrollView(out mViewStart, out mViewEnd);
                mViewMin = mViewStart;
                mViewMax = mViewEnd;
            }

            double sca = 1.0;
            if (mode == ZoomMode.Out) sca = -sca;
            // Each zoom step moves both ends by one point, inward or outward, clamped to the
            // captured bounds. Example: bounds 10..60, one zoom-in shows 11..59, and zooming out
            // never goes past 10..60.
            mViewMin += sca;
            mViewMax -= sca;
            if (mViewMin < mViewStart) mViewMin = mViewStart;
            if (mViewMax > mViewEnd) mViewMax = mViewEnd;

            moUCLogViewer.Chart.AxisX.Zoom(mViewMin, mViewMax);
            moUCLogViewer.Chart.RecalcScale();
        }

        // Function that initialize the menu bar
        // (VB.6 : Public Sub initBars())
        private void InitBars()
        {
            // Allow to use the menu bar
            moUCLogViewer.Chart.ToolBar = true;
            moUCLogViewer.Chart.MenuBar = false;

            // Init command enumeration index
            miMenuCmdIdx = -1;

            // (Setup UIChartFX(LGraphic).ToolBar(0) = False)
            moUCLogViewer.Chart.ToolBarObj.RemoveAt(0, 1);
            // (Setup UIChartFX(LGraphic).ToolBar(1) = False)
            moUCLogViewer.Chart.ToolBarObj.RemoveAt(1, 1);
            // (Setup UIChartFX(LGraphic).ToolBar(cmdExport) = False)
            moUCLogViewer.Chart.ToolBarObj.RemoveAt(2, 11);
            // (Setup UIChartFX(LGraphic).ToolBar(cmdXPos) = False)
            moUCLogViewer.Chart.ToolBarObj.RemoveAt(3,
                moUCLogViewer.Chart.ToolBarObj.Length - 3);

            // -- Save -- 
            // (VB.6 : iBtnCount = iBtnCount + 1)
            // (VB.6 : UIChartFX(LGraphic).ToolBar(iBtnCount) = True)
            moUCLogViewer.Chart.ToolBarObj.InsertAt(++miMenuCmdIdx, 1);
            // (VB.6 : UIChartFX(LGraphic).COMMAND(iBtnCount).Picture = 5)
            moUCLogViewer.Chart.ToolBarObj.Commands.AddCommand((int)CustomCommands.Save);
            moUCLogViewer.Chart.ToolBarObj.Commands[(int)CustomCommands.Save].Picture = 0x01;        // Export
            // (VB.6 : UIChartFX(LGraphic).COMMAND(iBtnCount).TIP = "Setup")
            moUCLogViewer.Chart.ToolBarObj.Commands[(int)CustomCommands.Save].Text = "Save chart file";
            // (VB.6 : UIChartFX(LGraphic).COMMAND(iBtnCount).ID = CMD_SETUP)
            moUCLogViewer.Chart.ToolBarObj[miMenuCmdIdx] = (int)CustomCommands.Save;
            // (VB.6: UIChartFX(LGraphic).COMMAND(iBtnCount).Enable = True)
            moUCLogViewer.Chart.ToolBarObj.Commands[(int)CustomCommands.Save].Enabled = true;

            // (VB.6 : iBtnCount = iBtnCount + 1)
            moUCLogViewer.Chart.ToolBarObj.InsertAt(++miMenuCmdIdx, 1);

            // (VB.6 : iBtnCount = iBtnCount + 1) Selecting new command identificator
            // (VB.6 : UIChartFX(LGraphic).ToolBar(iBtnCount) = True)
            moUCLogViewer.Chart.ToolBarObj.InsertAt(++miMenuCmdIdx, 1);
            // (VB.6 : UIChartFX(LGraphic).COMMAND(iBtnCount).Picture = 421)
            // (VB.6 : UIChartFX(LGraphic).COMMAND(iBtnCount).STYLE = COMMAND_COMBO)
            // (VB.6 : UIChartFX(LGraphic).COMMAND(iBtnCount).LOOKIN = COMBO_LIST)
            moUCLogViewer.Chart.ToolBarObj.Commands.AddCommand((int)CustomCommands.VisibleTracks);
            // miMenuCmdIdx is 2 here, equal to CustomCommands.VisibleTracks, so position and ID
            // agree. ClearFXChart and SetupTrack address this combo as Commands[2], so keep the
            // two equal if buttons move.
            moUCLogViewer.Chart.ToolBarObj.Commands[miMenuCmdIdx].Picture = 0x04;        // Choose
            // (VB.6 : iStatus = UIChartFX(LGraphic).Series.Count - 1)
            // (VB.6 : For i = 0 To iStatus)
            // (VB.6 : UIChartFX(LGraphic).ToolBar_CMD(iBtnCount).Item(i) = "Toto")
            // (VB.6 : Next)
            moUCLogViewer.Chart.ToolBarObj.Commands[miMenuCmdIdx].Text = "Visible Tracks";
            // (VB.6 : UIChartFX(LGraphic).COMMAND(iBtnCount).ID = CMD_COMBO)
            moUCLogViewer.Chart.ToolBarObj[miMenuCmdIdx] = (int)CustomCommands.VisibleTracks;
            // (VB.6: UIChartFX(LGraphic).COMMAND(iBtnCount).Enable = True)
            moUCLogViewer.Chart.ToolBarObj.Commands[miMenuCmdIdx].Enabled = true;

            // (VB.6 : iBtnCount = iBtnCount + 1) Selecting new command identificator
            // (VB.6 : UIChartFX(LGraphic).ToolBar(iBtnCount) = True)
            moUCLogViewer.Chart.ToolBarObj.InsertAt(++miMenuCmdIdx, 1);
            moUCLogViewer.Chart.ToolBarObj.Commands.AddCommand((int)CustomCommands.Zoom);
            // (Setup UIChartFX(LGraphic).COMMAND(iBtnCount).Picture = cmdZoom)
            moUCLogViewer.Chart.ToolBarObj.Commands[miMenuCmdIdx].Picture = 0x07; // Resize
            // (Setup UIChartFX(LGraphic).COMMAND(iBtnCount).STYLE = COMMAND_TOGGLE)
            moUCLogViewer.Chart.ToolBarObj.Commands[miMenuCmdIdx].Text = "Zoom";
            moUCLogViewer.Chart.ToolBarObj.Commands[miMenuCmdIdx].Style =
                CommandStyle.Toggle;
            // (Setup UIChartFX(LGraphic).COMMAND(iBtnCount).TIP = "X Zoom")
            moUCLogViewer.Chart.ToolBarObj[miMenuCmdIdx] = (int)CustomCommands.Zoom;
            // (VB.6: UIChartFX(LGraphic).COMMAND(iBtnCount).Enable = True)
            moUCLogViewer.Chart.ToolBarObj.Commands[miMenuCmdIdx].Enabled = true;

            // Loading picture
            ResourceManager resources = new ResourceManager("GraphicViewer.GraphicViewer",
                Assembly.GetExecutingAssembly());
            // (VB.6 : iPicture = UIChartFX(LGraphic).Commands.AddPicture(frmCode.imgZoomIn.Picture)) 
            Icon ZoomInIcon = (Icon)resources.GetObject("Zoom+");
            Icon ZoomOutIcon = (Icon)resources.GetObject("Zoom-");
            Icon AxeXTicker = (Icon)resources.GetObject("AxeXTicker");

            int picture = moUCLogViewer.Chart.Commands.AddPicture(ZoomInIcon.ToBitmap());

            // (VB.6 : iBtnCount = iBtnCount + 1)
            moUCLogViewer.Chart.ToolBarObj.InsertAt(++miMenuCmdIdx, 1);
            // (VB.6 : UIChartFX(LGraphic).ToolBar(iBtnCount) = True)
            moUCLogViewer.Chart.ToolBarObj.Commands.AddCommand(
                (int)CustomCommands.ZoomIn);
            // (VB.6 : UIChartFX(LGraphic).COMMAND(iBtnCount).Picture = iPicture)
            moUCLogViewer.Chart.ToolBarObj.Commands[miMenuCmdIdx].Picture = picture;
            // (VB.6 : UIChartFX(LGraphic).COMMAND(iBtnCount).STYLE = COMMAND_BUTTON)
            // (VB.6 : UIChartFX(LGraphic).COMMAND(iBtnCount).TIP = "X Zoom In")
            moUCLogViewer.Chart.ToolBarObj.Commands[miMenuCmdIdx].Text = "Zoom In";
            // (VB.6 : UIChartFX(LGraphic).COMMAND(iBtnCount).ID = CMD_UP)
            moUCLogViewer.Chart.ToolBarObj[miMenuCmdIdx] = (int)CustomCommands.ZoomIn;
            // (VB.6: UIChartFX(LGraphic).COMMAND(iBtnCount).Enable = True)
            moUCLogViewer.Chart.ToolBarObj.Commands[miMenuCmdIdx].Enabled = true;

            // (VB.6 : iPicture = UIChartFX(LGraphic).Commands.AddPicture(frmCode.imgZoomOut.Picture)) 
            picture = moUCLogViewer.Chart.Commands.AddPicture(ZoomOutIcon.ToBitmap()); ;

            // (VB.6 : iBtnCount = iBtnCount + 1)
            moUCLogViewer.Chart.ToolBarObj.InsertAt(++miMenuCmdIdx, 1);
            // (Setup UIChartFX(LGraphic).ToolBar(iBtnCount) = True)
            moUCLogViewer.Chart.ToolBarObj.Commands.AddCommand(
                (int)CustomCommands.ZoomOut);
            // (Setup UIChartFX(LGraphic).COMMAND(iBtnCount).Picture = iPicture)
            moUCLogViewer.Chart.ToolBarObj.Commands[miMenuCmdIdx].Picture = picture;
            // (Setup UIChartFX(LGraphic).COMMAND(iBtnCount).STYLE = COMMAND_BUTTON)
            // (Setup UIChartFX(LGraphic).COMMAND(iBtnCount).TIP = "X Zoom Out")
            moUCLogViewer.Chart.ToolBarObj.Commands[miMenuCmdIdx].Text = "Zoom Out";
            // (Setup UIChartFX(LGraphic).COMMAND(iBtnCount).ID = CMD_DOWN)
            moUCLogViewer.Chart.ToolBarObj[miMenuCmdIdx] =
                (int)CustomCommands.ZoomOut;
            // (VB.6: UIChartFX(LGraphic).COMMAND(iBtnCount).Enable = True)
            moUCLogViewer.Chart.ToolBarObj.Commands[miMenuCmdIdx].Enabled = true;

            // (VB.6 : iBtnCount = iBtnCount + 1)
            // (VB.6 : UIChartFX(LGraphic).ToolBar(iBtnCount) = True)
            moUCLogViewer.Chart.ToolBarObj.InsertAt(++miMenuCmdIdx, 1);

            // (VB.6 : iPicture = UIChartFX(LGraphic).Commands.AddPicture(frmCode.imgXTick.Picture)) 
            picture = moUCLogViewer.Chart.Commands.AddPicture(AxeXTicker.ToBitmap());
            // (VB.6 : iBtnCount = iBtnCount + 1) Selecting new command identificator
            // (VB.6 : UIChartFX(LGraphic).ToolBar(iBtnCount) = True)
            moUCLogViewer.Chart.ToolBarObj.InsertAt( ++miMenuCmdIdx, 1);
            moUCLogViewer.Chart.ToolBarObj.Commands.AddCommand((int)CustomCommands.AxeXTick);
            // (VB.6 : UIChartFX(LGraphic).COMMAND(iBtnCount).Picture = iPicture)
            moUCLogViewer.Chart.ToolBarObj.Commands[(int)CustomCommands.AxeXTick].Picture = picture;
            // (VB.6 : UIChartFX(LGraphic).COMMAND(iBtnCount).STYLE = COMMAND_BUTTON)
            // (VB.6 : UIChartFX(LGraphic).COMMAND(iBtnCount).TIP = "X Ticker")
            moUCLogViewer.Chart.ToolBarObj.Commands[(int)CustomCommands.AxeXTick].Text = "View Ticks on X Axis";
            // (VB.6 : UIChartFX(LGraphic).COMMAND(iBtnCount).ID = CMD_XPOS)
            moUCLogViewer.Chart.ToolBarObj[miMenuCmdIdx] =
                (int)CustomCommands.AxeXTick;
            // (VB.6: UIChartFX(LGraphic).COMMAND(iBtnCount).Enable = True)
            moUCLogViewer.Chart.ToolBarObj.Commands[(int)CustomCommands.AxeXTick].Enabled = true;

            // (VB.6 : iBtnCount = iBtnCount + 1)
            // (Setup UIChartFX(LGraphic).ToolBar(iBtnCount) = True)
            moUCLogViewer.Chart.ToolBarObj.InsertAt(++miMenuCmdIdx, 1);
            // (VB.6 : iBtnCount = iBtnCount + 1)
            // (Setup UIChartFX(LGraphic).ToolBar(iBtnCount) = True)
            moUCLogViewer.Chart.ToolBarObj.InsertAt(++miMenuCmdIdx, 1);
            // (VB.6 : iBtnCount = iBtnCount + 1)
            // (VB.6 : UIChartFX(LGraphic).COMMAND(iBtnCount).STYLE = COMMAND_BUTTON)  
            // (VB.6 : UIChartFX(LGraphic).ToolBar(iBtnCount) = True)
            moUCLogViewer.Chart.ToolBarObj.Commands.AddCommand(
                CMD_DATA_EDITOR);
            moUCLogViewer.Chart.ToolBarObj.Commands[CMD_DATA_EDITOR].Text = "Show Data Table";
            // (VB.6 : UIChartFX(LGraphic).COMMAND(iBtnCount).TIP = "Show datas")
            // (VB.6 : UIChartFX(LGraphic).COMMAND(iBtnCount).ID = CMD_DT)
            moUCLogViewer.Chart.ToolBarObj[miMenuCmdIdx] = CMD_DATA_EDITOR;
            // (VB.6: UIChartFX(LGraphic).COMMAND(iBtnCount).Enable = True)
            moUCLogViewer.Chart.ToolBarObj.Commands[
                CMD_DATA_EDITOR].Enabled = true;

            // (VB.6 : iBtnCount = iBtnCount + 1)
            // (VB.6 : UIChartFX(LGraphic).ToolBar(iBtnCount) = True)
            moUCLogViewer.Chart.ToolBarObj.InsertAt(++miMenuCmdIdx, 1);

            // From here miMenuCmdIdx no longer tracks a toolbar position. It becomes the base ID
            // of the per-track sub-commands (track n gets miMenuCmdIdx + n).
            miMenuCmdIdx = moUCLogViewer.Chart.ToolBarObj.Length;
        }

        // Function that search a track by its ILoggedItem
        private int GetTrackByILoggedItem(ILoggedItem item)
        {
            Track t;
            int i = 0;

            foreach (JALBERIO.Loggers.TimeFrameLogger.Track tmp in moSession.Tracks)
            {
                t = tmp;
                // The counter is incremented before the comparison, so the result is the 1-based
                // position; -1 means no track has that key.
                i++;
                if (String.Equals(t.Item.Key, item.Key))
                    return i;
            }
            // If we reach this line, item isn't in logger track list
            return -1;
        }

        // Function that returns the position of a value in the track enumerates
        private int GetEnumIndex(Track Trk, int value)
        {
            int enumIdx;
            int max;

            // Without enumerates the value is returned unchanged; otherwise its position in
            // Enumerates is returned.
            if (!(Trk.HasEnums))
                return value;
            enumIdx = 0;
            max = Trk.Enumerates.Count;
            foreach (Track.EnumValue enumVal in Trk.Enumerates)
            {
                if (value == enumVal.Value)
                    return enumIdx;
                enumIdx++;
            }
            // Count is one past the last enumerate, and SetupTrackEnum puts a blank label at that
            // position, so unmatched values are drawn on an empty level. Example: with 3
            // enumerates an unknown value maps to 3.
            return max;
        }

        // Will move inside DIRECTORY_DATA application news UCHistory...
        private void UpdateGraph(bool UpdateTrackValue)
        {
            // Iterator
            int i;
            // (setup Dim iStamp As Integer)
            int iStamp;
            // Graphic value to buffer
            GraphicValue objVal;
            // UI viewer main object
            Chart chart = moUCLogViewer.Chart;

            // No track registered !
            if (mTrackCount == 0)
            {
                // This return is outside the try, so pRescalePaneLimits is skipped when no track
                // is registered.
                return;
            }

            try
            {
                // UIChartFX(LGraphic) 'inutile tout est fait sur l'objet.
                // (VB.6 : If (UpdateValues) Then)
                if (UpdateTrackValue)
                {
                    // Repeated timestamp: no new point is opened, and the value is written at
                    // index moTickCounter - 1, so the last X point is overwritten instead of
                    // adding one.
                    chart.OpenData(COD.Values, 0, 0);
                    iStamp = (int)moTickCounter - 1;
                }
                else
                {
                    // (VB.6 : UIChartFX(LGraphic).ChartData =...
                    chart.OpenData(
                        COD.Values | (COD)0x80,
                        mTrackCount,
                        1);
                    // New timestamp: data is opened for mTrackCount series and one point, and
                    // every value and the legend are written at index 0 of that opening.
                    iStamp = 0;
                }

                // Updating values themselves...
                i = 0;
                // Buffer order is chart index order, which is also the series index.
                foreach (GraphicValue item in mRealTimeBuffer)
                {
                    objVal = ((GraphicValue)item);
                    // Buffer values are init with nan
                    if (!(objVal.IsInvalid)) // By NaN with c#...
                        // (VB.6 : UIChartFX(LGraphic).Value(i, iStamp) = .Value)
                        chart.Value[i, iStamp] = objVal.Value;
                    else
                        // (VB.6 : UIChartFX(LGraphic).Value(i, iStamp) = Nothing)
                        // Not working : need chart supports tag value for empty datas
                        // use the tag ti specify what will be drawn (missing data, nan etc...)
                        chart.Value[i, iStamp] = 1e108;
                    i++;
                }

                // If X max point reached, setup scrollable mode
                if (!(chart.Scrollable) && moTickCounter > _xMax)
                {
                    // Done once, when the tick counter first passes _xMax points.
                    chart.Scrollable = true;
                    // Update the scrollable boundary (have issue with that)
                    chart.AxisX.SetScrollView(0.0, _xMax);
                }
                // BoundaryLower is relative, so it may be set up in constant time...
                if (chart.Scrollable)
                {
                    // Keeps the last _xMax points in view. Example: with _xMax 50 and tick 120,
                    // the scroll position is 70.
                    chart.AxisX.ScrollPosition = (int)(moTickCounter - _xMax);
                }


                // (VB.6 : UIChartFX(LGraphic).Legend(iStamp) = DateTime.ToString(.Value))
                chart.Legend[iStamp] = moTickerLegend;

                // (VB.6 : If(UpdateValues)...)
                if (!(UpdateTrackValue))
                    chart.CloseData(COD.Values | (COD)0x10);
                else
                    chart.CloseData(COD.Values);

            }
            catch (Exception ex)
            {
                Debug.Print(ex.Message);
            }
            finally
            {
                // Rescaling runs after every update, even when the data update threw.
                pRescalePaneLimits();
            }
        }

        private void pRescalePaneLimits()
        {
            // Iterator
            int i;
            // Max value
            double dbl_max;
            // Min value
            double dbl_min;
            // Current values for the track
            double dblCurVal;
            // Concerned track
            Track objTrk;

            try
            {
                for (i = 0; i < mRealTimeBufferMax.Count; i++)
                {

                    // Track 0 uses the main Y axis (0), and track i uses axis i + 2, matching the
                    // YAxis set in SetupTrack. Example: track 1 uses axis 3.
                    int axe = (i != 0) ? (int)(i + 2) : i; // Y axe or
                    // Y2 axe
                    dbl_max = (double)mRealTimeBufferMax[i];
                    // For numeric tracks the running extremes set the axis. Equal extremes get 10
                    // added to the max so the axis keeps a height, and both bounds are rounded up.
                    // Example: 2.3..7.6 gives an axis of 3..8.
                    dbl_min = (double)mRealTimeBufferMin[i];
                    // Current value for the track
                    dblCurVal = ((GraphicValue)mRealTimeBuffer[i]).Value;
                    // Concerned track
                    objTrk = moSession.Tracks[(int)iTrackRegister[i]];

                    // Concerned axe
                    Axis objAxe = moUCLogViewer.Chart.Axis[axe];
                    // Case of enum tracks (feasable track group + track)
                    if (objTrk.HasEnums) // - MIN = 0 -
                    {
                        // Look for min in enum track
                        int iMinVal = Int32.MaxValue;
                        int iMaxVal = 0;
                        // Plotted values are enumerate positions, so the range is taken over the
                        // positions. FEASABLE_TRACK is left out of the maximum, so that enumerate
                        // alone cannot widen the range.
                        int iPos = -1;
                        foreach (Track.EnumValue item in objTrk.Enumerates)
                        {
                            iPos++;
                            // For the 'no data' enumerate case, 
                            // because FormFeasableGroup have a big size enazm table
                            // thus a big .Value, where enazm is only populated at 
                            // the begining and the end, but never in between.
                            if (iPos > iMaxVal && (item.Value != FEASABLE_TRACK))
                                iMaxVal = iPos;
                            if (iPos < iMinVal)
                                iMinVal = iPos;
                        }
                        objAxe.PixPerUnit = 10;
                        // Delta to see in the graphic is to big ?
                        if ((iMaxVal - iMinVal) > 15)
                        {
                            // Looking around current value
                            int iValMax = (int)dblCurVal;
                            // When the enum range is wider than 15, a 15-unit window is shown
                            // around the current value and pushed back inside the range. Example:
                            // range 0..40 with value 3 gives 0..15, and value 38 gives 31..46,
                            // moved to 25..40.
                            int iMVMax = iValMax - 7;  //min bar value
                            int iValMax2 = iValMax + 8;  //max bar value
                            if (iMVMax < iMinVal)
                            {
                                iMVMax = iMinVal;
                                iValMax2 = iMinVal + 15;
                            }

                            // Y2.Max = iMV + 3
                            if (iValMax2 > iMaxVal)
                            {
                                iValMax2 = iMaxVal;
                                iMVMax = iMaxVal - 15;
                            }

                            // Zooming around current value
                            objAxe.Min = iMVMax;   //minor bar
                            objAxe.Max = iValMax2;  //major bar
                            objAxe.SetScrollView(iMVMax, iValMax2);
                        }
                        else
                        {
                            // Adjust scale on min & max
                            objAxe.Max = iMaxVal;
                            objAxe.Min = iMinVal;
                            objAxe.SetScrollView(iMinVal, iMaxVal);
                        }
                    }
                    else
                    {
                        // If unique value in buffer (scaling against issue on Axe)
                        if (dbl_max == dbl_min)
                            dbl_max = dbl_min + 10.0;
                        // Set up Max Y for the current pos in Y
                        objAxe.Max = Math.Ceiling(dbl_max);
                        // Set up Min Y for the current pos in Y
                        objAxe.Min = Math.Ceiling(dbl_min);
                    }
                }
                // Force a scale update, only at this time
                moUCLogViewer.Chart.AxisY.AdjustScale();
            }
            catch (Exception ex)
            { Debug.Print(ex.Message); }
        }

        // Clear the viewer buffers
        private void ClearRealTimeBuffers()
        {
            // (VB.6 : UIChartFX(LGraphic).ChartData(iRTP_MAX, iChrtIdx)
            mRealTimeBufferMax.Clear();
            // (VB.6 : UIChartFX(LGraphic).ChartData(iRTP_MIN, iChrtIdx))
            mRealTimeBufferMin.Clear();
            // (VB.6 : UIChartFX(LGraphic).ChartData (,iChrtIdx))
            mRealTimeBuffer.Clear();
        }

        // Clear FXChart control 
        private void ClearFXChart()
        {
            // Reset track buffer
            mTrackCount = 0;
            // Panes, FXChartrg 
            for (int i = 0; i < (mRealTimeBuffer.Count + 3); i++)
            {
                // Resets axis 0 up to the last per-track axis. Example: 3 buffered tracks use axes
                // 0, 3 and 4, and the loop resets axes 0 to 5.
                moUCLogViewer.Chart.Axis[i].ResetScale();
                moUCLogViewer.Chart.Axis[i].SetScrollView(0, 0);
            }

            // Command 2, visible track
            for (int j = 0; j < mRealTimeBuffer.Count; j++)
                moUCLogViewer.Chart.ToolBarObj.Commands[2].RemoveSubCommand(0);

            // objGraph(0) => much like with VB6, only {0}...
            // (VB.6 : UIChartFX(LGraphic).ClearData(DC.Legends + DC.Panes + DC.Series))
            moUCLogViewer.Chart.ClearData((ClearDataFlag)0x03);
            // (VB.6 : UIChartFX(LGraphic).Legend.Clear())
            moUCLogViewer.Chart.Legend.Clear();
            // (VB.6 : UIChartFX(LGraphic).Panes.Clear())
            moUCLogViewer.Chart.Panes.Clear();
            // (VB.6 : UIChartFX(LGraphic).Series.Clear())
            moUCLogViewer.Chart.Series.Clear();
        }

        // UCGraph1_NewGraphData
        // (VB.6 : Public Sub cmdDrawData()) 
        // Redraw increment value
        private void FlushTrackRTVs(bool UpdateTrackValue)
        {
            // Control.Invoke is synchronous, so the session thread waits until the UI thread has
            // drawn the frame.
            if(moUCLogViewer.Chart.InvokeRequired)
                moUCLogViewer.Chart.Invoke(
                    new InvokeUpdateGraph(UpdateGraph), new object[] { UpdateTrackValue} );
            else
                UpdateGraph(UpdateTrackValue);
        }

        // (VB.6 : UIChartFX(i).AxisX.Min/Max = 0/1) beginning..ScrollViewBug WorkAround
        private void SetupRealtimeXAxe()
        {
            moUCLogViewer.Chart.AxisX.Step = 1;
            moUCLogViewer.Chart.AxisX.MinorStep = 1;
            moUCLogViewer.Chart.AxisX.Title = null;
        }

        // (VB.6 : Public Function AddGraphTrack(ByVal shtNextChartIdx As Short, ByVal shtNextLItfIdx As Short,
        // ByVal blnFromTrackDelete As Boolean) As Short
        private void AddGraphTrack(
            int iChartTrackIndex, int iLoggedTrackIndex, bool FromTrackDelete)
        {
            // Log track for new chart track
            Track mobjTrack;

            // LItfTrueMax is the known max track
            if (iLoggedTrackIndex < moSession.Tracks.Count)
            {
                // (VB.6 : Set mFXChartTP.LogTrackRef = LogTracks(iLitfIdx))
                mobjTrack = moSession.Tracks[iLoggedTrackIndex];
                // Setup track on graph
                if (moUCLogViewer.InvokeRequired)
                    moUCLogViewer.Chart.Invoke(
                        new InvokeSetupTrack(SetupTrack), new object[] {
                            mobjTrack, iChartTrackIndex , mobjTrack. HasEnums});
                else
                    SetupTrack(mobjTrack, iChartTrackIndex, mobjTrack.HasEnums);

                // Only for the first..Scaling problem
                if (mTrackCount == 0)
                {
                    // The X axis step settings are applied only when the first track is added.
                    if (moUCLogViewer.InvokeRequired)
                        moUCLogViewer.Chart.Invoke(new InvokeSetupRealtimeXAxe(SetupRealtimeXAxe));
                    else SetupRealtimeXAxe();
                }
                // Update current track counter
                mTrackCount++;
                // (VB.6 : mFXChartTP.blnFromTrackDelete = blnFromTrackDelete)
                // Because array indices aren't dynamically updated when track deletion occur....
                if (!FromTrackDelete)
                {
                    // Main value buffer
                    moRTBufferMtx.WaitOne();
                    // Buffers are appended only for genuinely new tracks. After a removal they
                    // already exist and keep their values. New entries start at 0 with min and max
                    // 0.
                    mRealTimeBuffer.Add(new GraphicValue(0.0, false));
                    mRealTimeBufferMax.Add(0.0);
                    mRealTimeBufferMin.Add(0.0);
                    moRTBufferMtx.ReleaseMutex();
                }
            }
        }

        // Setup the enumerate labels of a track on its axe
        // (VB.6 : UIChartFX(LGraphic).Series(ltpRef.ChartIdx).LegendIndex = (iChrtIdx + 1))
        private void SetupTrackEnum(Track track, SeriesAttributes serie, bool nan)
        {
            // Concerned axe
            Axis axe;
            int index;

            // Optional NaN for real-time charting which must be checked
            if (track.HasEnums)
            {
                // Setup step gallery
                // (Setup UIChartFX(LGraphic).Series(ltpRef.ChartIdx).Gallery = ChartFX.Gallery.Bar)
                serie.Gallery = Gallery.Step;
                // (Setup UIChartFX(LGraphic).Series(ltpRef.ChartIdx).Tag = 1) Thick
                serie.Tag = 1;//Thick

                // Redefine the concerned axe symbols
                // (VB.6 : Set mFXChartTP.X$FXAxe = UIChartFX(LGraphic).Axis(ltpRef.ChartIdx + 2))
                axe = moUCLogViewer.Chart.Axis[(int)serie.YAxis];
                // Enum tracks are drawn as steps with one label per enumerate position. Values
                // reach the chart as positions from GetEnumIndex, not as the enumerate values.
                axe.Step = 1; axe.LabelValue = 1;

                index = 0;
                // Label i is the name of the i-th enumerate. The optional blank label after them
                // catches unmatched values.
                foreach (Track.EnumValue enumVal in track.Enumerates)
                {
                    // setup the tick label merely by number index 
                    // (Setup mFXChartTP.X$FXAxe.Label(shtRealIdx) = 
                    // LogTrack.Enumerates(shtRealIdx).Key)
                    axe.Label[index++] = enumVal.Name;
                }
                // Quick fix - additional pseudo-switch state 'NaN'...
                if (nan)
                    axe.Label[index++] = "";
            }
        }

        // Function to setup FXChart object's datas pane
        private void SetupTrack(
            Track track, int index, bool nan)
        {
            // Main serie track
            SeriesAttributes serie;
            // Corresponding axe for the track
            Axis axe;
            // Main serie track pane
            Pane pane;

            try
            {
                // (Setup UIChartFX(LGraphic).Series(ltpRef.ChartIdx).Legend = ltpRef.LogTrackRef.Info)
                // (Setup serie = moUCLogViewer.Chart.Series[ltpRef.ChartIdx])
                serie = moUCLogViewer.Chart.Series[index];
                serie.Legend = track.Name;
                // Y1 axe
                if (index == 0)
                    // (Setup UIChartFX(LGraphic).Series(0).YAxis = ChartFX.YAxis.Y1) 0 <=> Y index
                    serie.YAxis = YAxis.Main;
                else
                    // (Setup UIChartFX(LGraphic).Series(1).YAxis = ChartFX.YAxis.Y3)
                    serie.YAxis = (YAxis)(index + 2);

                // Set up pane object
                // (VB.6 : UIChartFX(LGraphic).Panes(ltpRef.ChartIdx))
                pane = moUCLogViewer.Chart.Panes[index];
                // (VB.6 : pane.Title.Text = X$FXAxe.Title.Text)
                pane.Title.Text = track.Name;
                
                // V1 axe
                if (index == 0)
                {
                    // (VB.6 : UIChartFX(LGraphic).Series(0).YAxis = ChartFX.YAxis.Y1) 0 <=> Y index
                    moUCLogViewer.Chart.AxisY.Pane = 0;
                    // Title and color setup
                    // (VB.6 : UIChartFX(LGraphic).AxisY.Title.Text =
                    // ltpRef.LogTrackRef.UnitMeasure$)
                    moUCLogViewer.Chart.AxisY.Title.Text = track.UnitOfMeasure;
                    // (VB.6 : UIChartFX(LGraphic).AxisY.AutoScale = UIChartFX(LGraphic).Zoom)
                    // whithout zoom enable, and scale in realtime, axe scale is incoherent
                    moUCLogViewer.Chart.AxisY.AutoScale = false;
                    // (VB.6 : UIChartFX(LGraphic).AxisY.Gridlines = FGRIDFLAG)
                    moUCLogViewer.Chart.AxisY.Gridlines = true;
                    // (VB.6 : UIChartFX(LGraphic).AxisY.Label.Clear())
                    moUCLogViewer.Chart.AxisY.Label.Clear();
                    // (VB.6 : UIChartFX(LGraphic).AxisY.LabelFont.Size = 6)
                    moUCLogViewer.Chart.AxisY.Font = new Font("Arial", 6);
                    // (VB.6 : UIChartFX(LGraphic).AxisY.Step = 0)
                    moUCLogViewer.Chart.AxisY.Step = 0;
                }
                else
                {
                    // (VB.6 : UIChartFX(LGraphic).Series(1).YAxis = ChartFX.YAxis.Y3) 0 <=> Y index
                    // Set up axe object obviously
                    // (VB.6 : UIChartFX(LGraphic).Axis(UFC.Series(ltpRef.ChartIdx).YAxis))
                    axe = moUCLogViewer.Chart.Axis[(int)serie.YAxis];
                    axe.Step = 0;
                    // (VB.6 : UIChartFX(LGraphic).AxisY.LabelFont.Size = 6)
                    axe.Font = new Font("Arial", 6);
                    // (VB.6 : UIChartFX(LGraphic).AxisY.Label.Clear())
                    axe.Label.Clear();
                    // (VB.6 : UIChartFX(LGraphic).AxisY.Style = UFC.FXAxe.Left)
                    axe.Position = AxisPosition.Near;
                    // (VB.6 : UIChartFX(LGraphic).AxisY.Gridlines = FGRIDFLAG)
                    axe.Gridlines = true;
                    // (VB.6 : UIChartFX(LGraphic).AxisY.Gridlines = FVISIBLE)
                    axe.Visible = true;
                    // (VB.6 : UIChartFX(LGraphic).Series(1).YAxis = ChartFX.YAxis.Y3)
                    axe.Pane = index; // Y2 => Y3...
                    // (VB.6 : UIChartFX(LGraphic).AxisY2.AutoScale = UIChartFX(LGraphic).Zoom)
                    axe.AutoScale = false;
                    // Title and color setup
                    // (VB.6 : UIChartFX(LGraphic).AxisY.Title.Text = ltpRef.LogTrackRef.UnitMeasure$)
                    axe.Title.Text = track.UnitOfMeasure;
                    // (VB.6 : UIChartFX(LGraphic).AxisY.Title.TextColor = &H302a2eff&)
                    axe.Title.TextColor = Color.FromName(COLOR_UNITS);
                    pane.Title.Text = track.Name; // legend not display in track mini's found MDI ...
                }
                // The sub-command ID must be miMenuCmdIdx + index for Chart_UserCommand to recover
                // the series index.
                moUCLogViewer.Chart.ToolBarObj.Commands[2].SubCommandID[index] = miMenuCmdIdx + index;
                moUCLogViewer.Chart.ToolBarObj.Commands[miMenuCmdIdx + index].Text = track.Name;
                moUCLogViewer.Chart.ToolBarObj.Commands[miMenuCmdIdx + index].Picture = 0x07;
                moUCLogViewer.Chart.ToolBarObj.Commands[miMenuCmdIdx + index].Style =
                    CommandStyle.Toggle;

                // Minimum and maximum track visible
                // Update visibility on screen
                // (VB.6 : pane.Proportion = 1)
                if (moUCLogViewer.VisibleTracks >= MaxTrackVisible)
                {
                    // A new track starts hidden, with its toggle unchecked, when MaxTrackVisible
                    // tracks are already visible.
                    pane.Proportion = 0;
                    moUCLogViewer.Chart.ToolBarObj.Commands[miMenuCmdIdx + index].Checked = false;
                    serie.Visible = false;
                }
                else
                {
                    pane.Proportion = 1;
                    moUCLogViewer.Chart.ToolBarObj.Commands[miMenuCmdIdx + index].Checked = true;
                    serie.Visible = true;
                }

                // Associated enum values
                if (track.HasEnums)
                    SetupTrackEnum(track, serie, nan);

            }
            catch (Exception ex)
            {
                Debug.Print(ex.Message);
            }
        }

        /// <summary>
        /// Public reset. It holds the mutex throughout, and ClearFXChart must run before
        /// ClearRealTimeBuffers because it uses the buffer count to remove the per-track
        /// sub-commands.
        /// </summary>
        public void ResetGraph()
        {
            // Reset viewer params
            moRTBufferMtx.WaitOne();
            // A fresh array forgets every logged-to-chart mapping; InitLoggerTracks then marks all
            // entries as unknown.
            mUITracks = new int[FEASABLE_TRACK];
            InitLoggerTracks();
            moTickCounter = 0;
            //Reinitiate FXChart object datas and panes 
            ClearFXChart();
            // Clear local member buffers
            ClearRealTimeBuffers();
            iTrackRegister.Clear();
            moRTBufferMtx.ReleaseMutex();
        }
        #endregion

        #region Private enum

        private enum ZoomMode
        {
            In, Out
        };

        #endregion

        #region Private delegates

        // Update graph on UI
        private delegate void InvokeUpdateGraph(bool UpdateTrackValue);
        // Setup Track on UI... Adding track...
        private delegate void InvokeSetupTrack(Track Trk, int iChartTrackIndex, bool HasEnums);
        // Setup X axe on UI...
        private delegate void InvokeSetupRealtimeXAxe();

        #endregion
    }
}
