#Region " Directives "
Imports System.IO
Imports System.Xml
Imports System.Timers
Imports System.Threading
Imports System.Configuration


Imports DevComponents.DotNetBar

Imports JALBERIO.Common.UoM
Imports JALBERIO.Common.Types
Imports JALBERIO.Common.Items
Imports JALBERIO.Common.Types.Signals
Imports JALBERIO.Common.Types.UI

Imports JALBERIO.FX
Imports JALBERIO.FX.Types
Imports JALBERIO.FX.UI
Imports JALBERIO.FX.Devices
Imports JALBERIO.FX.Objects
Imports JALBERIO.FX.Profiles
Imports JALBERIO.FX.Applications
Imports JALBERIO.FX.Simulator.DispatcherEngine.FXSimulatorEngine
Imports LOAD = JALBERIO.FX.Applications.eLoadingState

Imports JALBERIO.Loggers

Imports JALBERIO.FX.Compilers
#End Region

<System.Runtime.InteropServices.ComVisible(False)> _
Partial Public Class FrmMain : Inherits Form


#Region " Private Conts "
    'Toolbar Session
    Private Const SESSION_BUTTON_NEW As String = "bNew"
    ''' <summary>
    ''' Names of the session toolbar items. DNetBarMngr_ItemClick switches on the clicked item's
    ''' Name, so each string must equal the Name given to its DotNetBar item, or the click falls
    ''' through with no action.
    ''' </summary>
    Private Const SESSION_BUTTON_LOAD As String = "bLoad"
    Private Const SESSION_BUTTON_SAVE As String = "bSave"
    Private Const SESSION_BUTTON_EXIT As String = "bExit"
    'View Session
    Private Const VIEW_BUTTON_NAME As String = "bView"
    ''' <summary>
    ''' View menu entries. The details and logger entries are toggles whose checked state is also
    ''' kept in moConfigParameters, while the toolbar and status bar entries go through
    ''' pShowHideBars.
    ''' </summary>
    Private Const VIEW_BUTTON_DETAILS_WINDOW As String = "bDetailsWindow"
    Private Const VIEW_BUTTON_LOGGER_WINDOW As String = "bLoggerWindow"
    Private Const VIEW_BUTTON_SESSION As String = "bSessionView"
    Private Const VIEW_BUTTON_PROCESSOR As String = "bProcessorView"
    Private Const VIEW_BUTTON_SHEET As String = "bSheetView"
    Private Const VIEW_BUTTON_STATUS_BAR As String = "bStatusBarView"
    'toobar tools
    Private Const BTN_CONFIGURATION As String = "bConfiguration"
    ''' <summary>
    ''' BTN_TIME_SLICE names a combo box item rather than a button; pConfiguration reads its text as
    ''' an integer time slice.
    ''' </summary>
    Private Const BTN_BATCH As String = "bBatch"
    Private Const BTN_TIME_STAMP As String = "bTimeStamp"
    Private Const BTN_TIME_SLICE As String = "cbxTimeSlice"
    Private Const BTN_RATE As String = "bRate"
    Private Const BTN_SETTINGS As String = "bSettings"
    Private Const BTN_UNITS As String = "bUnits"

    'AppSettings
    Private Const KEY_FWK_DB As String = "FXFrameworkDB"
    Private Const KEY_EXPORT As String = "ExportDebugPath"
    ''' <summary>
    ''' appSettings keys read by _readSettings. The graphic viewer value turns the graphic window on
    ''' only when it is the string "1"; a missing key yields Nothing, which leaves it off.
    ''' </summary>
    Private Const KEY_LOG_MNGR As String = "LoggerManager"
    Private Const KEY_GRAPH_VWR As String = "GraphicViewer"
    'Processor
    Private Const PROCESSOR_BUTTON_RUN As String = "bRun"
    Private Const PROCESSOR_BUTTON_STOP As String = "bStop"
    Private Const PROCESSOR_BUTTON_STEP As String = "bStep"
    Private Const PROCESSOR_BUTTON_COMPILE As String = "bCompile"
    'Menua
    Private Const MENU_NAME As String = "brMainMenu"
    'ToolBars
    Private Const TOOLBAR_SESSION_NAME As String = "tlbSession"
    ''' <summary>
    ''' The sheet toolbar holds the basket buttons that pEnableBasketBtns switches on and off.
    ''' </summary>
    Private Const TOOLBAR_SHEET_NAME As String = "tlbSheet"
    Private Const TOOLBAR_PROCESSOR_NAME As String = "tlbProcessor"
    'Status Bar
    Private Const STATUS_BAR_NAME As String = "stbMain"
    'Toolbar Watchlist
    Private Const BTN_ADD_BASKET As String = "btnAddBasket"
    ''' <summary>
    ''' Basket buttons on the sheet toolbar. pEnableBasketBtns makes them usable only while the
    ''' simulation is stopped.
    ''' </summary>
    Private Const BTN_REMOVE_BASKET As String = "btnRemoveBasket"
    Private Const BTN_RENAME_BASKET As String = "btnRenameBasket"
    Private Const BTN_CONTENTS As String = "bContents"
    'Help
    Private Const BTN_ABOUT As String = "bAbout"
    'Graphic
    Private Const BTN_GRAPHIC As String = "bGraphic"
    'LoggerCenter
    Private Const BTN_SAVE_LOG As String = "bSaveLog"
    'Tab
    Private Const LBL_INFO_STATUS As String = "lblItem"
    ''' <summary>
    ''' lblSimStatus carries only an icon chosen by pManageSimulationIcons. The other three labels
    ''' receive text through pSetStatusBar for the Info, Time and Clock panels.
    ''' </summary>
    Private Const LBL_SIMULATION_STATUS As String = "lblSimStatus"
    Private Const LBL_SIMULATION_TIME As String = "lblSimTime"
    Private Const LBL_TIMER As String = "lblTime"

    ''' <summary>
    ''' Image indexes in the status bar's image list. The OFF icon shows while the UI is enabled,
    ''' that is while the simulation is stopped, and the ON icon shows while it runs.
    ''' </summary>
    Private Const SIMULATION_OFF_ICON_INDEX As Integer = 18
    Private Const SIMULATION_ON_ICON_INDEX As Integer = 17
    'DockingWindows
    Private Const APP_WINDOW_NAME As String = "Application Window"
    ''' <summary>
    ''' Tab captions of the left docking window. TAB_NETWORK_NAME and TAB_OBJS_NAME are also the
    ''' captions of the profile and objects root nodes, and the two hardware names label the device
    ''' and extended hardware roots.
    ''' </summary>
    Private Const TAB_NETWORK_NAME As String = "Profile"
    Private Const TAB_OBJS_NAME As String = "Objects"
    Private Const TAB_HW_NAME As String = "Hardware"
    Private Const TAB_DEV_HW_NAME As String = "Device Hardware"
    Private Const HW_EXTENDED_IOS As String = "Extended Hardware"

    ''' <summary>
    ''' Tab positions follow the order of the AddTab calls in pLayoutForm; moWatchMngr_SelectedWatch
    ''' selects tabs by the same numbers 0, 1 and 2.
    ''' </summary>
    Private Const TAB_NETWORK_INDEX As Integer = 0
    Private Const TAB_OBJS_INDEX As Integer = 1
    Private Const TAB_HW_INDEX As Integer = 2

    ''' <summary>
    ''' Indexes into ImgLstNetBar for the icons of the three tabs.
    ''' </summary>
    Private Const TAB_NETWORK_ICON_INDEX As Integer = 13
    Private Const TAB_OBJS_ICON_INDEX As Integer = 14
    Private Const TAB_HW_ICON_INDEX As Integer = 15

    'Context Menu Tags
    Private Const BTN_CNTX_MENU As String = "cTreeMenu"
    ''' <summary>
    ''' Sub-items of the tree context menu cTreeMenu. pEnableContextMenu hides them all and then
    ''' shows those that fit the chosen item. DNetBarMngr_ItemClick recognises bSetValue and
    ''' bSetValueOnly by Tag and the rest by Name.
    ''' </summary>
    Private Const BTN_SET_TYPE As String = "bSetType"
    Private Const BTN_SET_VALUE As String = "bSetValue"
    Private Const BTN_SET_VALUEONLY As String = "bSetValueOnly"
    Private Const BTN_ADD_WATCH As String = "bAddWatch"
    Private Const BTN_INSTANT_WATCH As String = "bInstantWatch"
    Private Const BTN_SHOW_DETAILS As String = "bShowDetails"
    'Context Menu Tags
    Private Const BTN_CNTX_WATCHMENU As String = "cWatchMenu"

    ''' <summary>
    ''' Sub-items of the watch list context menu cWatchMenu, shown by
    ''' moWatchMngr_ContextMenuLaunched.
    ''' </summary>
    Private Const BTN_REMOVE_WATCHITEM As String = "bRemoveWatchItem"
    Private Const BTN_RENAME_WATCHITEM As String = "bRenameWatchItem"
    Private Const BTN_EDIT_WATCHITEM As String = "bEditWatchValue"

    ''' <summary>
    ''' bTemp is compared against an item's Tag, not its Name. A clicked item tagged bTemp opens the
    ''' value editor and adds a watch, just as bSetValue does.
    ''' </summary>
    Private Const BTN_SW_PORT As String = "bTemp"
    Private Const BTN_REMOVE_WATCH As String = "bRemove"

    Private Const VALUE_INDEX As Integer = 3

    Private Const FREE_MEMORY_RATIO_LOW As Integer = 0

    ''' <summary>
    ''' Slots of maPaths filled by _readSettings; ReDim maPaths(4) creates exactly these five
    ''' entries, 0 to 4.
    ''' </summary>
    Private Const TYPES_PATH_INDEX As Integer = 0
    Private Const OBJECTS_PATH_INDEX As Integer = 1
    Private Const DEVICES_PATH_INDEX As Integer = 2
    Private Const OEM_TABLE_TYPES_PATH_INDEX As Integer = 3
    Private Const MC_TABLE_TYPES_PATH_INDEX As Integer = 4

#End Region

#Region " Private Enum "

    ''' <summary>
    ''' Panels addressed by pSetStatusBar. Only Info, Time and Clock map to a label there, so
    ''' passing the other values changes nothing.
    ''' </summary>
    Private Enum StatusBarPanels
        Info
        Progress
        Status
        Time
        Clock
    End Enum

    ''' <summary>
    ''' Standalone is the default value of moMode, so the form runs standalone unless Init is
    ''' called. PlugIn hides the Load button, enables New from the start and skips writing the
    ''' session file in pSaveSession.
    ''' </summary>
    Private Enum StartupMode
        Standalone
        PlugIn
    End Enum
#End Region

#Region " Private Structures "

    Private Structure MEMORYSTATUS
        Dim dwLength As Integer
        Dim dwMemoryLoad As Integer
        Dim dwTotalPhys As Integer
        Dim dwAvailPhys As Integer
        Dim dwTotalPageFile As Integer
        Dim dwAvailPageFile As Integer
        Dim dwTotalVirtual As Integer
        Dim dwAvailVirtual As Integer
    End Structure

    ''' <summary>
    ''' Window visibility flags persisted between runs by pLoadConfigParameters and
    ''' pSaveConfigParameters. The View menu and the BarClosing handler keep them in step with the
    ''' windows.
    ''' </summary>
    Private Structure ConfigParameters
        Dim DetailsVisible As Boolean
        Dim LoggerVisible As Boolean
    End Structure
#End Region

#Region " Private Delegate "

    ''' <summary>
    ''' Delegates used with Control.Invoke, so that dispatcher callbacks arriving on another thread
    ''' update the status bar, toolbar buttons and details pane on the UI thread.
    ''' </summary>
    Private Delegate Sub SimulationTimeUpdater(ByVal tf As TimeFrameLogger.TimeFrame)
    Private Delegate Sub UIStatusBarUpdater(ByVal panel As StatusBarPanels, ByVal Msg As String)
    Private Delegate Sub ButtonItemUpdater(ByVal toolBar As String, ByVal button As String, ByVal enabled As Boolean)
    Private Delegate Sub DetailUpdater()
#End Region

#Region " Private Data "
    ''' <summary>
    ''' Non-Nothing only while the About dialog is open; pShowAboutInfo uses it to ignore a second
    ''' request during that time.
    ''' </summary>
    Private m_frmAbout As FrmAbout

    ''' <summary>
    ''' Serialises pAddInstantWatch, so only one instant-watch request reaches the dispatcher at a
    ''' time.
    ''' </summary>
    Private delMutex As Mutex

    ''' <summary>
    ''' Created in FrmMain_Load after the layout is built. Its ChangeDspWatchList and
    ''' CoreDeviceClockTick events feed the watches and the clock display, and its SimStatus decides
    ''' which UI actions are allowed.
    ''' </summary>
    Private WithEvents moDispatcher As Dispatcher
    Private msFileName As String

    ''' <summary>
    ''' Docking bar holding the Profile, Objects and Hardware tabs. pLayoutForm sets it, and it is
    ''' used to switch tabs when a watch is selected.
    ''' </summary>
    Private moApplBar As Bar

    ''' <summary>
    ''' Rebuilt on each pLoadApplication call as either the sim or the macro builder. WithEvents
    ''' rebinds ApplicationLoading to the new instance, so its progress reaches the status bar.
    ''' </summary>
    Private WithEvents moNewAppBuilder As DeviceApplicationBuilder

    Private moTypeBuilder As TypeBuilderEx

    ''' <summary>
    ''' Item last picked in a tree (by drag or right click) or in the watch list context menu. The
    ''' context-menu commands in DNetBarMngr_ItemClick act on this item, so it must be set before
    ''' the menu opens.
    ''' </summary>
    Private moItem As JALBERIO.FX.ISimulableItem
    Private moFieldItem As IFieldItem
    Private moNode As TreeNode

    ''' <summary>
    ''' Session holding the application documents, the watch baskets and the NeedSave, NeedExport
    ''' and NeedInit flags. It is assigned only in FrmMain_Load; later loads refill it rather than
    ''' replace it.
    ''' </summary>
    Private moSession As Session

    ''' <summary>
    ''' Assigned in pLayoutForm, which attaches the WithEvents handlers below. Most basket and watch
    ''' events only mark the session as needing a save.
    ''' </summary>
    Private WithEvents moWatchMngr As NewUIWatchManager

    ''' <summary>
    ''' Created first in the constructor, because the UnitsSystem setter uses it without a Nothing
    ''' check.
    ''' </summary>
    Private moItemValuesManager As ItemValuesManager
    Private moCurrBasket As Basket

    ''' <summary>
    ''' Created in pLayoutForm. It owns the logger window and the time frames shown on the clock,
    ''' and it is disposed when the form closes.
    ''' </summary>
    Private moLoggerMngr As UILoggerManager

    ''' <summary>
    ''' Details pane manager. Its ItemValueModified event writes the new value straight to the
    ''' dispatcher.
    ''' </summary>
    Private WithEvents moDetailMngr As UIDetailManager
    Private moGraphMngr As UIGraphicManager
    ''' <summary>
    ''' Set by _readSettings. moGraphMngr is created only when this is True, so every use of
    ''' moGraphMngr is guarded by it.
    ''' </summary>
    Private mbEnableGraphic As Boolean

    ''' <summary>
    ''' Plug-in documents received through LoadApplication. FrmMain_Load passes them to the Session
    ''' and then drops these references.
    ''' </summary>
    Private moAppDoc As XmlDocument
    Private moSessionDoc As XmlDocument
    ''' <summary>
    ''' True when the application document is a macro, which makes pLoadApplication use the macro
    ''' builder.
    ''' </summary>
    Private mbIsMacro As Boolean
    ''' <summary>
    ''' Folder paths for types, objects and devices, plus the two table folders passed to
    ''' SetNVOTablesPaths, indexed by the *_PATH_INDEX constants.
    ''' </summary>
    Private maPaths As String()

    ''' <summary>
    ''' Framework folder passed by the host through Init; stays Nothing in standalone mode.
    ''' </summary>
    Private msStartupPath As String
    Private moMode As StartupMode
    ''' <summary>
    ''' Indicates the first activation of the DIP.
    ''' </summary>
    Private mbFirstActivation As Boolean

    ''' <summary>
    ''' A configuration class of the logger that indicates if the data needs to be saved and the time of saving.
    ''' It is obtained at the loading of the DIP.
    ''' </summary>
    Private moLogSavingOpt As SavingSettings

    ''' <summary>
    ''' Measure unit
    ''' </summary>
    Private moUnitsSystem As MeasureSystem
    ''' <summary>
    ''' Number of clock ticks received. The Time panel counts each tick as half a second of
    ''' simulation time.
    ''' </summary>
    Private miRealTimeClock As Long
    ''' <summary>
    ''' Last command sent through pDriveSimulation. While it is SimStep or Pause, the clock tick
    ''' handler re-enables Step after each tick.
    ''' </summary>
    Private mLastCommand As eCommand
    ''' <summary>
    ''' Name of the loaded sim or macro file. In standalone mode pSaveSession writes the session
    ''' beside it as that name plus ".session".
    ''' </summary>
    Private msSimFileName As String
    Private msSessionFileName As String
    Private moConfigParameters As ConfigParameters

#End Region


#Region " Public Property "

    ''' <summary>
    ''' Setting the units pushes the new system to the session, watch manager and logger when each
    ''' exists, and unconditionally to the item values manager. The Nothing checks matter because
    ''' the constructor sets this property before those objects are created.
    ''' </summary>
    Public Property UnitsSystem() As MeasureSystem
        Get
            Return moUnitsSystem
        End Get
        Set(ByVal value As MeasureSystem)
            moUnitsSystem = value

            If Not moSession Is Nothing Then
                moSession.SystemOfMeasure = value
            End If

            If Not moWatchMngr Is Nothing Then
                moWatchMngr.UnitsSystem = value
            End If

            If Not moLoggerMngr Is Nothing Then
                moLoggerMngr.UnitsSystem = value
            End If

            moItemValuesManager.UnitsSystem = value
        End Set
    End Property

    ''' <summary>
    ''' Accepts only "SI" or "US". Any other text makes pGetMesurementSystem raise
    ''' InvalidOperationException before anything changes.
    ''' </summary>
    Public WriteOnly Property UnitsSystemString() As String
        Set(ByVal value As String)
            UnitsSystem = pGetMesurementSystem(value)
        End Set
    End Property

#End Region

#Region " Constructors "

    ''' <summary>
    ''' Builds the designer controls, then the item values manager, then sets SI units. The managers
    ''' that depend on the docking layout are created later, in FrmMain_Load.
    ''' </summary>
    Public Sub New()
        ' Questa chiamata è richiesta da Progettazione Windows Form.
        InitializeComponent()

        moItemValuesManager = New ItemValuesManager()

        moDispatcher = Nothing

        delMutex = New Mutex()


        UnitsSystem = MeasureSystem.SI
    End Sub

#End Region

#Region " Applications downloading events "

    ''' <summary>
    ''' Maps each loading stage to a word for the status bar. Stages without a case show "Loading "
    ''' followed by an empty word.
    ''' </summary>
    Private Sub moNewAppBuilder_ApplicationLoading(ByVal state As LOAD, ByVal percent As Integer) Handles moNewAppBuilder.ApplicationLoading
        Dim sMsg As String = ""

        Select Case state

            Case eLoadingState.StartLoadingConnections
                sMsg = "Connection"
            Case eLoadingState.StartLoadingDeviceInfo
                sMsg = "Device Info"
            Case eLoadingState.StartLoadingDeviceProfile
                sMsg = "Profile"
            Case eLoadingState.StopLoadingDeviceProfile
                sMsg = "Object"
            Case eLoadingState.StopLoadingPorts
                sMsg = "Ports"
            Case Else
                sMsg = ""

        End Select

        With CType(DNetBarMngr.Bars(STATUS_BAR_NAME).GetItem("pbarItem"), ProgressBarItem)
            ' Redraws only when progress has moved more than five points past the bar. With the
            ' bar at 10, a report of 14 is skipped, while 16 updates both the text and the bar.
            ' Reports below the current value are also skipped until the bar is reset to 0.
            If (percent - .Value) > 5 Then
                pSetStatusBar(StatusBarPanels.Info, "Loading " & sMsg)
                .Value = percent
                ' Refresh repaints the bottom dock site immediately, so the new value is visible
                ' while the load is still in progress.
                barBottomDockSite.Refresh()
            End If
        End With
    End Sub

#End Region

#Region " FrmMain Load Event "

    ''' <summary>
    ''' Plug-in data is loaded here rather than in Load, so the window is already on screen while
    ''' the application builds. mbFirstActivation limits this to the first Shown event, and an empty
    ''' application closes and disposes the form.
    ''' </summary>
    Private Sub FrmMain_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        If (mbFirstActivation) Then
            If moMode = StartupMode.PlugIn Then
                Dim bSuccess As Boolean = LoadData(moSession.AppXmlDoc, moSession.XmlDoc, mbIsMacro)
                If bSuccess = False Then
                    Me.Close()
                    Me.Dispose()
                End If
            End If

            mbFirstActivation = False
        End If
    End Sub

    ''' <summary>
    ''' Order matters here. Settings and saved visibility are read before pLayoutForm creates the
    ''' watch, details and logger managers; the dispatcher needs the watch manager; and in plug-in
    ''' mode the session needs moAppDoc and moSessionDoc from LoadApplication.
    ''' </summary>
    Private Sub FrmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim oUIMng As New JALBERIO.FX.UI.UIManager()

        CType(DNetBarMngr.Bars(STATUS_BAR_NAME).GetItem("pbarItem"), ProgressBarItem).Value = 0

        'Read parameters
        _readSettings(moMode, msStartupPath)

        'Read auxiliary file parameters
        pLoadConfigParameters()

        pLayoutForm()

        tvProfile.ImageList = JALBERIO.FX.UI.UIManager.ImageList()
        tvApplication.ImageList = JALBERIO.FX.UI.UIManager.ImageList()
        tvHardware.ImageList = JALBERIO.FX.UI.UIManager.ImageList()
        mbFirstActivation = True

        ' The dispatcher is created after pLayoutForm, because the next line hands it to the watch
        ' manager made there.
        moDispatcher = New Dispatcher()

        moWatchMngr.SetDispatcher(moDispatcher)

        pSetUpMenus()

        If moMode = StartupMode.PlugIn Then
            moSession = New Session(moAppDoc, moSessionDoc)
            moAppDoc = Nothing
            moSessionDoc = Nothing
        Else
            moSession = New Session()
        End If

        ' A fresh session must be compiled, and its exported inputs written, before the first run,
        ' so both flags start True. Nothing has changed yet, so NeedSave starts False.
        moSession.NeedExport = True
        moSession.NeedInit = True
        moSession.NeedSave = False
        moSession.SystemOfMeasure = moUnitsSystem

        If Not moSession Is Nothing Then
            Me.Text = Me.Text & " - " & moSession.Name
        End If

        'not in StartupMode.Standalone
        If moMode = StartupMode.PlugIn Then
            ' Clears the trees, managers and dispatcher before the first Shown event loads the
            ' plug-in data.
            pClearEnviroment()
        End If

    End Sub

    ''' <summary>
    ''' Closing is refused while the simulation runs. Otherwise the user may save the session, the
    ''' window visibility flags are written, and the dispatcher and logger are disposed.
    ''' </summary>
    Private Sub FrmMain_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        If moDispatcher.SimStatus = eDispState.SimRun Then
            MsgBox("Stop the simulation before exit!", MsgBoxStyle.Information)
            e.Cancel = True
            Return
        End If

        ' check if needs to save this session
        pAskForSaving()

        pSaveConfigParameters()

        moDispatcher.Dispose()
        moLoggerMngr.Dispose()
        If mbEnableGraphic Then
            moGraphMngr.Clear()
        End If
    End Sub

#End Region

#Region " Watches events "

    ''' <summary>
    ''' Handles only Add notifications. pUpdateFieldWatch expands a structured output into one watch
    ''' per leaf field; any other output is updated as a single watch.
    ''' </summary>
    Private Sub moDispatcher_ChangeDspWatchList(ByVal simOutput As JALBERIO.FX.ISimulableOutput, ByVal wmMode As JALBERIO.FX.eWatchMode) Handles moDispatcher.ChangeDspWatchList
        If wmMode = eWatchMode.Add Then
            If TypeOf simOutput.GetTypeInfo Is StructType Then
                pUpdateFieldWatch(simOutput)
            Else
                Me.moWatchMngr.UpdateWatch(simOutput, eSimulDir.Output)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs on each dispatcher clock tick, possibly off the UI thread, so the status bar, Step
    ''' button and details updates go through Invoke. The time label uses the count before it is
    ''' incremented: the first tick shows 0.0 and the eighth shows 3.5.
    ''' </summary>
    Private Sub moDispatcher_CoreDeviceClockTick(ByVal dt As Date, ByVal idx As Integer) Handles moDispatcher.CoreDeviceClockTick

        ' The logger turns the dispatcher timestamp into a time frame, whose TimeStamp fills the
        ' Clock panel.
        Dim tf As TimeFrameLogger.TimeFrame = moLoggerMngr.UpdateTimeFrame(dt)
        pUISetStatusBar(StatusBarPanels.Clock, tf.TimeStamp.ToString())
        Dim dTime As Double = 0.5 * miRealTimeClock
        pUISetStatusBar(StatusBarPanels.Time, String.Format("Simulation Time: {0:0.0}", dTime))

        miRealTimeClock += 1

        ' pDriveSimulation disables Step when a step starts and the next tick re-enables it, so a
        ' new step can be issued only after the previous one has produced a tick.
        If ((mLastCommand = eCommand.SimStep) Or (mLastCommand = eCommand.Pause)) Then
            If Me.InvokeRequired Then
                Me.Invoke(New ButtonItemUpdater(AddressOf pEnableButtonItem), TOOLBAR_PROCESSOR_NAME, PROCESSOR_BUTTON_STEP, True)
            Else
                pEnableButtonItem(TOOLBAR_PROCESSOR_NAME, PROCESSOR_BUTTON_STEP, True)
            End If
        End If

        'update detail windows
        If Me.InvokeRequired Then
            Me.Invoke(New DetailUpdater(AddressOf pDetailUpdater))
        Else
            pDetailUpdater()
        End If

    End Sub

    Private Sub pDetailUpdater()
        moDetailMngr.Refresh()
    End Sub


    ''' <summary>
    ''' Walks a structured item depth first. Nested struct fields recurse; leaf fields are cast to
    ''' outputs and updated as output watches.
    ''' </summary>
    Private Sub pUpdateFieldWatch(ByVal item As Object)
        For Each itm As IFieldItem In CType(item, StructItem).Fields
            If TypeOf itm.Type Is StructType Then
                pUpdateFieldWatch(itm)
            Else
                Me.moWatchMngr.UpdateWatch(CType(itm, JALBERIO.FX.ISimulableOutput), eSimulDir.Output)
            End If
        Next
    End Sub

#Region " Watch List events "

#Region " Basket events "


    ''' <summary>
    ''' Removes a watch the user deleted in the list, passing the direction that ItemValuesManager
    ''' derives from the item.
    ''' </summary>
    Private Sub moWatchMngr_ItemRemovedByUser(ByVal item As JALBERIO.FX.ISimulableItem) Handles moWatchMngr.ItemRemovedByUser
        moWatchMngr.RemoveWatch(item, ItemValuesManager.RetrieveSimulDir(item))
    End Sub

    ''' <summary>
    ''' A new basket marks the session dirty, gets its own graphic when graphics are on, and
    ''' refreshes the basket buttons for the basket that is now current.
    ''' </summary>
    Private Sub moWatchMngr_AddedBasket(ByVal basket As Basket) Handles moWatchMngr.AddedBasket
        moSession.NeedSave = True
        If mbEnableGraphic Then
            moGraphMngr.AddGraphic(basket.Key)
        End If

        Me.pEnableBasketBtns(pIsSimulationStop(moDispatcher.SimStatus), Me.moWatchMngr.CurrentBasket.IsDefault, Me.moWatchMngr.IsBasketLimitReached())
    End Sub

    ''' <summary>
    ''' Keeps the graphic window and the basket buttons in step with the basket the user switched
    ''' to.
    ''' </summary>
    Private Sub moWatchMngr_SelectedBasket(ByVal key As String) Handles moWatchMngr.SelectedBasket
        If mbEnableGraphic Then
            moGraphMngr.SelectCurrentGraphic(key)
        End If

        Me.pEnableBasketBtns(pIsSimulationStop(moDispatcher.SimStatus), Me.moWatchMngr.CurrentBasket.IsDefault, Me.moWatchMngr.IsBasketLimitReached())
    End Sub

    Private Sub moWatchMngr_RemovedBasket(ByVal key As String) Handles moWatchMngr.RemovedBasket
        moSession.NeedSave = True
    End Sub

    Private Sub moWatchMngr_RenamedBasket(ByVal key As String) Handles moWatchMngr.RenamedBasket
        moSession.NeedSave = True
    End Sub

    Private Sub moWatchMngr_ReorderedBasket() Handles moWatchMngr.ReorderedBasket
        moSession.NeedSave = True
    End Sub

#End Region

    ''' <summary>
    ''' Records a value edited in the watch list in the item values manager, which pSaveSession
    ''' writes out with the session.
    ''' </summary>
    Private Sub moWatchMngr_ItemValueModified(ByVal item As JALBERIO.FX.ISimulableInput) Handles moWatchMngr.ItemValueModified
        moItemValuesManager.ChangeItemValue(item)
    End Sub

    ''' <summary>
    ''' When a watch is added for an input that has no value yet, the value editor opens at once.
    ''' Outputs are left as they are.
    ''' </summary>
    Private Sub moWatchMngr_AddedItemWithNullValue(ByVal item As JALBERIO.FX.ISimulableItem) Handles moWatchMngr.AddedItemWithNullValue
        If TypeOf item Is JALBERIO.FX.ISimulableInput Then
            pSetValue(CType(item, JALBERIO.FX.ISimulableInput), True)
        End If
    End Sub

    ''' <summary>
    ''' Shows only Remove and Rename, plus Edit for input items. It then pops the menu at the cursor
    ''' and stores the item in moItem for the click handler.
    ''' </summary>
    Private Sub moWatchMngr_ContextMenuLaunched(ByVal item As JALBERIO.FX.ISimulableItem) Handles moWatchMngr.ContextMenuLaunched
        Dim cntx As ButtonItem = CType(Me.DNetBarMngr.ContextMenus(BTN_CNTX_WATCHMENU), ButtonItem)
        Dim ctxItem As ButtonItem

        For Each ctxItem In cntx.SubItems
            ctxItem.Visible = False
        Next

        cntx.SubItems(BTN_REMOVE_WATCHITEM).Visible = True
        cntx.SubItems(BTN_RENAME_WATCHITEM).Visible = True
        cntx.SubItems(BTN_EDIT_WATCHITEM).Visible = (ItemValuesManager.RetrieveSimulDir(item) = JALBERIO.FX.eSimulDir.Input)

        cntx.Popup(System.Windows.Forms.Cursor.Position)

        moItem = item
    End Sub

    ''' <summary>
    ''' A watch added during a run is logged immediately; in every case the session is marked dirty.
    ''' </summary>
    Private Sub moWatchMngr_AddedWatch(ByVal watch As Watch) Handles moWatchMngr.AddedWatch
        If moDispatcher.SimStatus = eDispState.SimRun Then
            moLoggerMngr.Log(watch)
        End If

        moSession.NeedSave = True
    End Sub

    ''' <summary>
    ''' Watch updates are logged only while running. Stop and StateCross are ignored, and any other
    ''' state is reported in a message box.
    ''' </summary>
    Private Sub moWatchMngr_UpdatedWatch(ByVal watch As Watch) Handles moWatchMngr.UpdatedWatch
        If (moDispatcher.SimStatus = eDispState.SimRun) Then
            moLoggerMngr.Log(watch)
        ElseIf (moDispatcher.SimStatus = eDispState.SimStop Or moDispatcher.SimStatus = eDispState.SimStateCross) Then

        Else
            MsgBox("FrmMain:moWatchMngr_UpdatedWatch " & moDispatcher.SimStatus.ToString())
        End If

    End Sub

    Private Sub moWatchMngr_RenamedWatch(ByVal item As JALBERIO.FX.ISimulableItem, ByVal basketKey As String) Handles moWatchMngr.RenamedWatch
        moSession.NeedSave = True
    End Sub

    ''' <summary>
    ''' Drops the logger entry of a removed watch. Application items give their key through late
    ''' binding on Object; other items are cast to SWPort to get theirs.
    ''' </summary>
    Private Sub moWatchMngr_RemovedWatch(ByVal item As JALBERIO.FX.ISimulableItem, ByVal basketKey As String) Handles moWatchMngr.RemovedWatch
        moSession.NeedSave = True
        Dim objItm As Object
        Dim oSWPort As SWPort

        Dim sKey As String
        If TypeOf item Is JALBERIO.Common.Items.IApplicationItem Then
            objItm = item
            sKey = objItm.Key
        Else
            oSWPort = CType(item, SWPort)
            sKey = oSWPort.Key
        End If

        moLoggerMngr.Remove(sKey)
    End Sub

    ''' <summary>
    ''' Selecting a watch switches to the tree that shows its item and highlights that node.
    ''' DeviceItem and ObjectItem also open in the details pane. A NetworkItem uses the type of its
    ''' root item to choose the profile or objects tree, and an SWPort is mapped to the XPPoint or
    ''' HWPort that the hardware tree holds.
    ''' </summary>
    Private Sub moWatchMngr_SelectedWatch(ByVal item As JALBERIO.FX.ISimulableItem) Handles moWatchMngr.SelectedWatch
        Dim tvTree As TreeView = Nothing
        Dim oItem As Object = Nothing
        Dim oTargetNode As TreeNode
        Dim iIndexDockTab As Integer

        If TypeOf (item) Is DeviceItem Then
            tvTree = Me.tvProfile
            oItem = item
            iIndexDockTab = 0
            moDetailMngr.ShowDetail(item, Nothing)
        ElseIf TypeOf (item) Is ObjectItem Then
            tvTree = Me.tvApplication
            oItem = item
            iIndexDockTab = 1
            moDetailMngr.ShowDetail(item, Nothing)
        ElseIf TypeOf (item) Is NetworkItem Or TypeOf (item) Is DeviceItem Then

            Dim oSubNodeItem As Object = item

            If TypeOf oSubNodeItem.RetrieveRoot Is DeviceItem Then
                tvTree = Me.tvProfile
                oItem = item
                iIndexDockTab = 0
            ElseIf TypeOf oSubNodeItem.RetrieveRoot Is ObjectItem Then
                tvTree = Me.tvApplication
                oItem = item
                iIndexDockTab = 1
            End If

        ElseIf TypeOf (item) Is SWPort Then
            tvTree = Me.tvHardware
            Dim oSWPort As SWPort = CType(item, SWPort)
            ' In the hardware tree, XTXP software ports appear as expansion points and all other
            ' ports as hardware ports, so the lookup differs.
            If oSWPort.Is_XTXP_SWPort Then
                oItem = pRetrieveXPPoint(moSession.Application, oSWPort)
            Else
                oItem = pRetrieveHWPort(moSession.Application.Device, oSWPort)
            End If

            iIndexDockTab = 2

        End If

        ' Clears the highlight of the previous selection before the node for the new item is
        ' searched for and coloured.
        pResetSelectedNode(tvTree)

        Me.moApplBar.SelectedDockTab = iIndexDockTab

        oTargetNode = pRetrieveNode(tvTree.Nodes, oItem)
        If Not oTargetNode Is Nothing Then
            With oTargetNode
                .EnsureVisible()
                .BackColor = SystemColors.Highlight
                .ForeColor = SystemColors.HighlightText
            End With
        End If

        tvTree.SelectedNode = oTargetNode

    End Sub

#End Region

#End Region

#Region " DNetBarMngr events "
    ''' <summary>
    ''' Docking or undocking the details window changes the space left to the watch list, which is
    ''' resized to fit. Other bars are ignored.
    ''' </summary>
    Private Sub DNetBarMngr_BarDock(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DNetBarMngr.BarDock
        Dim oBar As Bar = CType(sender, Bar)

        If (Not moDetailMngr Is Nothing _
            AndAlso oBar.Text = moDetailMngr.WindowName) Then
            moWatchMngr.ResizeTheList()
        End If
    End Sub

    Private Sub DNetBarMngr_BarUndock(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DNetBarMngr.BarUndock
        Dim oBar As Bar = CType(sender, Bar)

        If (Not moDetailMngr Is Nothing _
            AndAlso oBar.Text = moDetailMngr.WindowName) Then
            moWatchMngr.ResizeTheList()
        End If
    End Sub

    ''' <summary>
    ''' First dispatches on the clicked item's Name for toolbar and menu commands. It then acts on
    ''' moItem for context-menu commands, identified by Tag or Name.
    ''' </summary>
    Private Sub DNetBarMngr_ItemClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles DNetBarMngr.ItemClick
        Dim bButtonChecked As Boolean
        Dim oButton As DevComponents.DotNetBar.BaseItem = CType(sender, DevComponents.DotNetBar.BaseItem)
        Dim oBar As DevComponents.DotNetBar.Bar

        Select Case oButton.Name     'Session
            Case SESSION_BUTTON_LOAD
                Call pLoadSession()
            Case SESSION_BUTTON_NEW
                Call pNewSession()
            Case SESSION_BUTTON_SAVE
                Call pSaveSession()
            Case SESSION_BUTTON_EXIT
                Me.Close()                 'View Session
            Case VIEW_BUTTON_DETAILS_WINDOW
                ' The check mark reflects the current visibility: clicking a checked entry hides
                ' the window and clicking an unchecked one shows it. The new state is stored for
                ' the next start.
                bButtonChecked = CType(oButton, ButtonItem).Checked
                If bButtonChecked Then
                    moDetailMngr.Visible = False
                    moConfigParameters.DetailsVisible = False
                    CType(oButton, ButtonItem).Checked = False
                    moWatchMngr.ResizeTheList()
                Else
                    moDetailMngr.Visible = True
                    moConfigParameters.DetailsVisible = True
                    CType(oButton, ButtonItem).Checked = True
                    moWatchMngr.ResizeTheList()
                End If

            Case VIEW_BUTTON_LOGGER_WINDOW
                bButtonChecked = CType(oButton, ButtonItem).Checked
                If bButtonChecked Then
                    moLoggerMngr.Visible = False
                    moConfigParameters.LoggerVisible = False
                    CType(oButton, ButtonItem).Checked = False
                Else
                    moLoggerMngr.Visible = True
                    moConfigParameters.LoggerVisible = True
                    CType(oButton, ButtonItem).Checked = True
                End If

            Case VIEW_BUTTON_SESSION
                oBar = DNetBarMngr.Bars(TOOLBAR_SESSION_NAME)
                pShowHideBars(oButton, oBar)

            Case VIEW_BUTTON_PROCESSOR
                oBar = DNetBarMngr.Bars(TOOLBAR_PROCESSOR_NAME)
                pShowHideBars(oButton, oBar)
                'View Sheet
            Case VIEW_BUTTON_SHEET
                oBar = DNetBarMngr.Bars(TOOLBAR_SHEET_NAME)
                pShowHideBars(oButton, oBar)
            Case VIEW_BUTTON_STATUS_BAR
                oBar = DNetBarMngr.Bars(STATUS_BAR_NAME)
                pShowHideBars(oButton, oBar)

                'Configuration
            Case BTN_BATCH
            Case BTN_TIME_STAMP
            Case BTN_RATE
                pSelectRate()
            Case BTN_SETTINGS
                pLoadSettings()
            Case BTN_UNITS
                pLoadUnits()

                'Processor
            Case PROCESSOR_BUTTON_RUN
                pDriveSimulation(eCommand.SimRun)
            Case PROCESSOR_BUTTON_STOP
                pDriveSimulation(eCommand.SimStop)
            Case PROCESSOR_BUTTON_STEP
                pDriveSimulation(eCommand.SimStep)
            Case PROCESSOR_BUTTON_COMPILE

                'WatchList
            Case BTN_ADD_BASKET
                moWatchMngr.AddBasket()
            Case BTN_REMOVE_BASKET
                moWatchMngr.RemoveBasket(moWatchMngr.CurrentBasket.Key)
            Case BTN_RENAME_BASKET
                moWatchMngr.RenameBasket()

            Case BTN_CONTENTS
                'Help
            Case BTN_ABOUT
                pShowAboutInfo()
            ' The time slice combo box reports its clicks here as well; its text becomes the
            ' dispatcher's time slice.
            Case BTN_TIME_SLICE
                pConfiguration(oButton)
            Case BTN_GRAPHIC
            Case BTN_SAVE_LOG
                'Logger
                moLoggerMngr.SaveSession(Nothing)
        End Select

        ' Context-menu items are told apart after the switch. Tag bTemp or bSetValue opens the
        ' value editor and adds a watch; Tag bSetValueOnly opens it without adding one. Both then
        ' refresh the details pane for moItem.
        Dim bUpdateDetailsWindow As Boolean = (Not (oButton.Tag Is Nothing) AndAlso (oButton.Tag.ToString() = BTN_SW_PORT Or oButton.Tag.ToString() = BTN_SET_VALUE))

        Dim bSetValueOnly As Boolean = (Not (oButton.Tag Is Nothing) AndAlso oButton.Tag.ToString() = BTN_SET_VALUEONLY)

        If bUpdateDetailsWindow Then
            pSetValue(CType(moItem, JALBERIO.FX.ISimulableInput), True)
            moDetailMngr.ShowDetail(moItem, Nothing)
        ElseIf bSetValueOnly Then
            pSetValue(CType(moItem, JALBERIO.FX.ISimulableInput), False)
            moDetailMngr.ShowDetail(moItem, Nothing)
        ElseIf oButton.Name = BTN_EDIT_WATCHITEM Then
            pSetValue(CType(moItem, JALBERIO.FX.ISimulableInput), False)
        ElseIf oButton.Name = BTN_ADD_WATCH Then
            pAddWatch(CType(moItem, JALBERIO.FX.ISimulableOutput))
            moDetailMngr.ShowDetail(moItem, Nothing)
        ElseIf oButton.Name = BTN_INSTANT_WATCH Then
            pAddInstantWatch(CType(moItem, JALBERIO.FX.ISimulableOutput))
            moDetailMngr.ShowDetail(moItem, Nothing)
        ElseIf oButton.Name = BTN_REMOVE_WATCH Or oButton.Name = BTN_REMOVE_WATCHITEM Then
            moWatchMngr.RemoveWatch(moItem, ItemValuesManager.RetrieveSimulDir(moItem))
        ElseIf oButton.Name = BTN_RENAME_WATCHITEM Then
            moWatchMngr.EditItem(moItem)
        ElseIf oButton.Name = BTN_SET_TYPE Then
            pSetType(moItem)
            moDetailMngr.ShowDetail(moItem, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' When the user closes the details or logger window with its close box, the View menu check
    ''' and the saved visibility flag are cleared to match.
    ''' </summary>
    Private Sub DNetBarMngr_BarClosing(ByVal sender As System.Object, ByVal e As DevComponents.DotNetBar.BarClosingEventArgs) Handles DNetBarMngr.BarClosing

        Dim oMenuButton As DevComponents.DotNetBar.BaseItem = DNetBarMngr.Bars(MENU_NAME).Items(VIEW_BUTTON_NAME)
        Dim oBar As Bar = CType(sender, Bar)

        If (oBar.Text = moDetailMngr.WindowName) Then
            CType(oMenuButton.SubItems(VIEW_BUTTON_DETAILS_WINDOW), ButtonItem).Checked = False
            moConfigParameters.DetailsVisible = False
            moWatchMngr.ResizeTheList()
        ElseIf (oBar.Text = moLoggerMngr.WindowName) Then
            CType(oMenuButton.SubItems(VIEW_BUTTON_LOGGER_WINDOW), ButtonItem).Checked = False
            moConfigParameters.LoggerVisible = False
        End If

    End Sub

    ''' <summary>
    ''' Sets the check mark of an entry under the main menu's View item.
    ''' </summary>
    Private Sub SetMenuChecked(ByVal sMenuItem As String, ByVal bChecked As Boolean)
        Dim oMenuButton As DevComponents.DotNetBar.BaseItem = Me.DNetBarMngr.Bars(MENU_NAME).Items(VIEW_BUTTON_NAME)

        CType(oMenuButton.SubItems(sMenuItem), ButtonItem).Checked = bChecked
    End Sub

    ''' <summary>
    ''' Load is offered only in standalone mode. New starts enabled only in plug-in mode; in
    ''' standalone mode pLoadSession enables it once a session file has been found.
    ''' </summary>
    Private Sub pSetUpMenus()
        Dim oButton As ButtonItem = CType(DNetBarMngr.Bars(TOOLBAR_SESSION_NAME).Items(SESSION_BUTTON_LOAD), ButtonItem)
        oButton.Visible = (moMode = StartupMode.Standalone)
        oButton = CType(DNetBarMngr.Bars(TOOLBAR_SESSION_NAME).Items(SESSION_BUTTON_NEW), ButtonItem)
        oButton.Enabled = (moMode = StartupMode.PlugIn)
    End Sub

    ''' <summary>
    ''' True means the simulation is stopped. The basket buttons (when a basket exists), Run and
    ''' Step, the session buttons and the status icon all switch together, and Stop gets the
    ''' opposite state.
    ''' </summary>
    Private Sub pEnableUI(ByVal enabled As Boolean)
        If Not moWatchMngr.CurrentBasket Is Nothing Then
            pEnableBasketBtns(enabled, moWatchMngr.CurrentBasket.IsDefault, moWatchMngr.IsBasketLimitReached())
        End If

        pEnableProcessorBtns(enabled)
        pManageSimulationIcons(enabled)
        pSessionEnabled(enabled)
    End Sub

    ''' <summary>
    ''' While running, all three basket buttons are off. When stopped, Add is on until the basket
    ''' limit is reached, Remove is off for the default basket, and Rename is on. For example,
    ''' stopped on the default basket with the limit reached gives Add off, Remove off and Rename
    ''' on.
    ''' </summary>
    Private Sub pEnableBasketBtns(ByVal simStop As Boolean, ByVal defaultSheet As Boolean, ByVal maxReached As Boolean)
        Dim btnn As ButtonItem = CType(DNetBarMngr.Bars(TOOLBAR_SHEET_NAME).Items(BTN_ADD_BASKET), ButtonItem)
        Dim btnr As ButtonItem = CType(DNetBarMngr.Bars(TOOLBAR_SHEET_NAME).Items(BTN_REMOVE_BASKET), ButtonItem)
        Dim btn As ButtonItem = CType(DNetBarMngr.Bars(TOOLBAR_SHEET_NAME).Items(BTN_RENAME_BASKET), ButtonItem)

        If Not simStop Then
            btnn.Enabled = False
            btnr.Enabled = False
            btn.Enabled = False
        Else
            btnn.Enabled = Not maxReached
            btnr.Enabled = Not defaultSheet
            btn.Enabled = True
        End If

    End Sub

    Private Sub pEnableProcessorBtns(ByVal enabled As Boolean)
        pEnableButtonItem(TOOLBAR_PROCESSOR_NAME, PROCESSOR_BUTTON_STEP, enabled)
        pEnableButtonItem(TOOLBAR_PROCESSOR_NAME, PROCESSOR_BUTTON_RUN, enabled)
        pEnableButtonItem(TOOLBAR_PROCESSOR_NAME, PROCESSOR_BUTTON_STOP, Not enabled)
    End Sub

    ''' <summary>
    ''' Looks the button up by toolbar and item name on each call. It is also the target of the
    ''' ButtonItemUpdater delegate used from the clock tick.
    ''' </summary>
    Private Sub pEnableButtonItem(ByVal toolBar As String, ByVal button As String, ByVal enabled As Boolean)
        Dim btn As ButtonItem = CType(DNetBarMngr.Bars(toolBar).Items(button), ButtonItem)

        btn.Enabled = enabled
    End Sub

    Private Sub pSessionEnabled(ByVal enabled As Boolean)
        Dim btn As ButtonItem = CType(DNetBarMngr.Bars(TOOLBAR_SESSION_NAME).Items(SESSION_BUTTON_NEW), ButtonItem)
        Dim btn1 As ButtonItem = CType(DNetBarMngr.Bars(TOOLBAR_SESSION_NAME).Items(SESSION_BUTTON_SAVE), ButtonItem)

        btn.Enabled = enabled
        btn1.Enabled = enabled
    End Sub

    ''' <summary>
    ''' Run and StateCross count as not stopped, and Stop and Offline as stopped. Any other state
    ''' falls through to the Boolean default, False.
    ''' </summary>
    Private Function pIsSimulationStop(ByVal simulationState As eDispState) As Boolean
        Dim bStop As Boolean

        Select Case simulationState
            Case eDispState.SimRun, eDispState.SimStateCross
                bStop = False

            Case eDispState.SimStop, eDispState.SimOffline
                bStop = True
        End Select

        Return bStop
    End Function

    ''' <summary>
    ''' Toggles a toolbar from its menu entry: a checked entry hides the bar, an unchecked one shows
    ''' it, and the check is then inverted to match.
    ''' </summary>
    Private Sub pShowHideBars(ByVal oBaseItem As DevComponents.DotNetBar.BaseItem, ByVal oBar As Bar)
        Dim oButItem As ButtonItem = CType(oBaseItem, ButtonItem)

        If oButItem.Checked Then
            oBar.Hide()
        Else
            oBar.Show()
        End If

        oButItem.Checked = Not oButItem.Checked
    End Sub

    ''' <summary>
    ''' The icon follows pEnableUI: an enabled UI means the simulation is off.
    ''' </summary>
    Private Sub pManageSimulationIcons(ByVal enabled As Boolean)
        Dim oLabel As LabelItem = CType(DNetBarMngr.Bars(STATUS_BAR_NAME).Items(LBL_SIMULATION_STATUS), LabelItem)

        If enabled Then
            oLabel.ImageIndex = SIMULATION_OFF_ICON_INDEX
        Else
            oLabel.ImageIndex = SIMULATION_ON_ICON_INDEX
        End If
    End Sub

#End Region

#Region " External interfaces "

    ''' <summary>
    ''' Called by a host before the form loads. Switching to PlugIn mode here changes how
    ''' FrmMain_Load, _readSettings and pSetUpMenus behave.
    ''' </summary>
    Public Sub Init(ByVal startupPath As String)
        moMode = StartupMode.PlugIn
        msStartupPath = startupPath
    End Sub

    ''' <summary>
    ''' Stores the host's documents for FrmMain_Load. Nothing is built from them until the first
    ''' Shown event.
    ''' </summary>
    Public Sub LoadApplication(ByVal appDoc As XmlDocument, ByVal sessionDoc As XmlDocument, ByVal loadingMacro As Boolean)
        moAppDoc = appDoc
        moSessionDoc = sessionDoc
        mbIsMacro = loadingMacro
    End Sub

    ''' <summary>
    ''' Exposes the session document so that a plug-in host can read the session back.
    ''' </summary>
    Public ReadOnly Property SessionDoc() As XmlDocument
        Get
            Return moSession.XmlDoc
        End Get
    End Property

    ''' <summary>
    ''' Builds the application. When it has at least one object, it is wired into the session, item
    ''' values, baskets, optional graphics, watch list and dispatcher, and then the trees are filled
    ''' and the UI enabled. With no objects, a message is shown and False is returned, and the new
    ''' application is not handed to the session or shown.
    ''' </summary>
    Public Function LoadData(ByVal appDoc As XmlDocument, ByVal sessionDoc As XmlDocument, ByVal loadingMacro As Boolean) As Boolean
        Dim bLoadingOK As Boolean = True

        Me.Cursor = Cursors.WaitCursor

        Dim oApp As DeviceApplication = pLoadApplication(appDoc, loadingMacro)

        If (Not oApp.AppObjects Is Nothing AndAlso oApp.AppObjects.Count > 0) Then
            moSession.LoadApplication(oApp)
            moItemValuesManager.LoadApplication(oApp)

            'Init Base Watchlist
            If Not sessionDoc Is Nothing Then
                ' With a session document, baskets are read from its root element; without one,
                ' pLoadBaskets builds the default set.
                Dim sessionNode As XmlNode = sessionDoc.DocumentElement
                pLoadBaskets(sessionNode)
            Else
                pLoadBaskets(Nothing)
            End If

            'Init Base graphic
            If mbEnableGraphic Then
                moGraphMngr.LoadGraphics(moSession.WatchBaskets)
            End If

            ' The watch manager needs the session before it loads the baskets that the session now
            ' holds.
            moWatchMngr.SetSession(moSession)
            moWatchMngr.LoadBaskets(moSession.WatchBaskets)

            ' Prepares the dispatcher with the device and the ContainsFailRel flag of the
            ' application objects.
            moDispatcher.InitApplication(oApp.Device, CType(oApp.AppObjects, AppObjects).ContainsFailRel)

            pShowApplication(oApp)
            pEnableUI(True)
            moWatchMngr.RefreshUnit()

            'added to put 0 the value of timing progress bar
            CType(DNetBarMngr.Bars(STATUS_BAR_NAME).GetItem("pbarItem"), ProgressBarItem).Value = 0

        Else
            MessageBox.Show("The application is empty. The simulation cannot start.", "Info", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            bLoadingOK = False
        End If

        Me.Cursor = Cursors.Default

        Return bLoadingOK
    End Function

#End Region

#Region " Session's Management "
    ''' <summary>
    ''' Visibility settings are kept in FXSimulator.xml under a JALBERIO folder in
    ''' LocalApplicationData. A missing file is created with an empty Settings element. A file that
    ''' cannot be parsed is replaced in memory only, so both flags keep their False default.
    ''' </summary>
    Private Sub pLoadConfigParameters()
        Dim didAppData As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData)
        didAppData = System.IO.Path.Combine(didAppData, "JALBERIO")

        If Not System.IO.Directory.Exists(didAppData) Then
            System.IO.Directory.CreateDirectory(didAppData)
        End If

        Dim fileName As String = System.IO.Path.Combine(didAppData, "FXSimulator.xml")
        Dim doc As XmlDocument = New XmlDocument()

        If Not System.IO.File.Exists(fileName) Then
            doc.LoadXml("<Simulator><Settings/></Simulator>")
            doc.Save(fileName)
        End If

        Try
            doc.Load(fileName)
        Catch ex As Exception
            doc.LoadXml("<Simulator><Settings/></Simulator>")
        End Try

        ' Both the default document and the in-memory replacement for an unreadable file contain
        ' the Settings element this lookup needs.
        Dim nd As XmlNode = doc.DocumentElement.SelectSingleNode("Settings")
        Dim el As XmlElement = CType(nd.SelectSingleNode("Details"), XmlElement)

        ' Compared with Boolean.TrueString, the "True" text that pSaveConfigParameters writes via
        ' ToString. Any other text, or a missing attribute, leaves the flag False.
        If (Not el Is Nothing) Then
            moConfigParameters.DetailsVisible = el.GetAttribute("Visible") = Boolean.TrueString
        End If

        el = CType(nd.SelectSingleNode("Logger"), XmlElement)

        If (Not el Is Nothing) Then
            moConfigParameters.LoggerVisible = el.GetAttribute("Visible") = Boolean.TrueString
        End If
    End Sub

    ''' <summary>
    ''' Reads the same file, adds Details and Logger elements when they are missing, writes the
    ''' current flags as "True" or "False", and saves. It relies on the folder that
    ''' pLoadConfigParameters created during FrmMain_Load.
    ''' </summary>
    Private Sub pSaveConfigParameters()
        Dim didAppData As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData)
        didAppData = System.IO.Path.Combine(didAppData, "JALBERIO")

        Dim fileName As String = System.IO.Path.Combine(didAppData, "FXSimulator.xml")
        Dim doc As XmlDocument = New XmlDocument()

        If Not System.IO.File.Exists(fileName) Then
            doc.LoadXml("<Simulator><Settings/></Simulator>")
            doc.Save(fileName)
        End If

        Try
            doc.Load(fileName)
        Catch ex As Exception
            doc.LoadXml("<Simulator><Settings/></Simulator>")
        End Try

        Dim nd As XmlNode = doc.DocumentElement.SelectSingleNode("Settings")
        Dim el As XmlElement = CType(nd.SelectSingleNode("Details"), XmlElement)

        If (el Is Nothing) Then
            el = CType(doc.CreateNode(XmlNodeType.Element, "Details", ""), XmlElement)
            nd.AppendChild(el)
        End If

        el.SetAttribute("Visible", moConfigParameters.DetailsVisible.ToString())

        el = CType(nd.SelectSingleNode("Logger"), XmlElement)

        If (el Is Nothing) Then
            el = CType(doc.CreateNode(XmlNodeType.Element, "Logger", ""), XmlElement)
            nd.AppendChild(el)
        End If

        el.SetAttribute("Visible", moConfigParameters.LoggerVisible.ToString())

        doc.Save(fileName)
    End Sub

    ''' <summary>
    ''' Standalone open. The user picks a .sim or .mcr file, the environment is cleared, the
    ''' application document and any companion session document are loaded, and LoadData builds
    ''' everything from them.
    ''' </summary>
    Private Sub pLoadSession()
        Dim oSimIndex As Integer
        Dim sLoaderFileName As String
        Dim bCheck As Boolean
        Dim bLoadingSuccess As Boolean
        Dim nd As XmlDocument = Nothing

        Dim opnFm As New OpenFileDialog
        With opnFm
            .Filter = "Simulator Files (*.sim)|*.sim|Macro files (*.mcr)|*.mcr"
            .Title = "Open a simulable file..."
        End With

        If opnFm.ShowDialog = Windows.Forms.DialogResult.OK Then
            pClearEnviroment()

            ' Keeps the text after the last backslash: "folder\plant.mcr" gives "plant.mcr", and
            ' that name is what gets loaded and stored.
            oSimIndex = opnFm.FileName.LastIndexOf("\")
            sLoaderFileName = opnFm.FileName.Substring(oSimIndex + 1)

            bCheck = False

            ' Any name containing "mcr" selects the macro builder: "plant.mcr" gives True and
            ' "plant.sim" gives False.
            If InStr(sLoaderFileName, "mcr") > 0 Then
                bCheck = True
            End If

            Dim doc As XmlDocument = New XmlDocument()
            ' With no resolver set, the document's external DTDs and entities are not fetched.
            doc.XmlResolver = Nothing
            doc.Load(sLoaderFileName)

            moSession.AppXmlDoc = doc
            msSimFileName = sLoaderFileName
            ' The session file name is the sim file name plus ".session", for example
            ' "plant.sim.session"; pSaveSession writes to the same name.
            msSessionFileName = msSimFileName & ".session"

            If System.IO.File.Exists(msSessionFileName) Then
                nd = New XmlDocument()
                nd.XmlResolver = Nothing
                nd.Load(msSessionFileName)
                moSession.XmlDoc = nd

                ' A session file exists, so starting a New session becomes available.
                pEnableButtonItem(TOOLBAR_SESSION_NAME, SESSION_BUTTON_NEW, True)
            End If

            bLoadingSuccess = LoadData(doc, nd, bCheck)
            moItemValuesManager.ResetAllChangedItems(moDispatcher)
        End If

    End Sub

    ''' <summary>
    ''' Offers to save, clears the environment and rebuilds the application from the same
    ''' application document, but with a cleared session and default baskets.
    ''' </summary>
    Private Sub pNewSession()
        Dim nd As XmlDocument = Nothing
        Dim oApp As DeviceApplication

        pAskForSaving()

        pClearEnviroment()

        nd = moSession.AppXmlDoc

        oApp = pLoadApplication(nd, mbIsMacro)

        moSession.LoadApplication(oApp)
        moSession.Clear()

        'Init Base Watchlist
        pLoadBaskets(Nothing)

        'Init Base graphic
        If mbEnableGraphic Then
            moGraphMngr.LoadGraphics(moSession.WatchBaskets)
        End If

        moWatchMngr.LoadBaskets(moSession.WatchBaskets)

        moDispatcher.InitApplication(oApp.Device, CType(oApp.AppObjects, AppObjects).ContainsFailRel)

        pShowApplication(oApp)

    End Sub

    ''' <summary>
    ''' Asks only when the session has unsaved changes; Yes saves, and No discards the changes
    ''' without further notice.
    ''' </summary>
    Private Sub pAskForSaving()
        If moSession Is Nothing Then
            Return
        End If

        If (moSession.NeedSave) Then
            Dim askMsg As MsgBoxResult = MsgBox("Do you want to save the current session?", MsgBoxStyle.YesNo)

            If (askMsg = MsgBoxResult.Yes) Then
                pSaveSession()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds one XML document from the session, then appends the watch baskets and the changed
    ''' item values under its root. ReorderBasket runs first, so the baskets are written in their
    ''' current order. The file is written only in standalone mode, next to the sim file.
    ''' </summary>
    Private Sub pSaveSession()
        Dim nd As XmlDocument = moSession.SaveOnXml()

        moWatchMngr.ReorderBasket()
        moWatchMngr.SaveOnXml(nd, nd.DocumentElement)

        moItemValuesManager.SaveOnXml(nd, nd.DocumentElement)

        moSession.NeedSave = False

        If (moMode = StartupMode.Standalone) Then
            nd.Save(msSimFileName & ".session")
        End If
    End Sub
#End Region

#Region " Private Methods "
#Region " Generic "
    ''' <summary>
    ''' Empties the three trees, every manager and the dispatcher. In standalone mode, the next run
    ''' must also export the application again.
    ''' </summary>
    Private Sub pClearEnviroment()
        tvProfile.Nodes.Clear()
        tvHardware.Nodes.Clear()
        tvApplication.Nodes.Clear()

        moWatchMngr.Clear()
        moLoggerMngr.Clear()
        If mbEnableGraphic Then
            moGraphMngr.Clear()
        End If
        moDetailMngr.Clear()
        moDispatcher.Clear()

        If (moMode = StartupMode.Standalone) Then
            moSession.NeedExport = True
        End If

    End Sub

#End Region

#Region " Application's Management "
    ''' <summary>
    ''' Creates the builders from the configured folders and builds a DeviceApplication from the
    ''' document root, using the macro builder when loadingMacro is True. The type builder is shared
    ''' through GetInstance, so its pool is cleared first to drop the types of a previous
    ''' application.
    ''' </summary>
    Private Function pLoadApplication(ByVal doc As XmlDocument, ByVal loadingMacro As Boolean) As DeviceApplication
        Dim dStartTime As Date = Now
        moTypeBuilder = TypeBuilderEx.GetInstance(maPaths(TYPES_PATH_INDEX) & "\SNVTs.xml")
        moTypeBuilder.ClearPool()
        moTypeBuilder.SetNVOTablesPaths(maPaths(OEM_TABLE_TYPES_PATH_INDEX), maPaths(MC_TABLE_TYPES_PATH_INDEX))
        Dim oObjectBuilder As ObjectBuilder = New ObjectBuilder(maPaths(OBJECTS_PATH_INDEX), moTypeBuilder)

        Dim oDeviceBuilder As DeviceBuilder = New XmlDeviceBuilder(maPaths(DEVICES_PATH_INDEX))

        If (Not loadingMacro) Then
            moNewAppBuilder = New SimDeviceApplicationBuilder(moTypeBuilder, oObjectBuilder, oDeviceBuilder)
        Else
            moNewAppBuilder = New McrDeviceApplicationBuilder(moTypeBuilder, oObjectBuilder, oDeviceBuilder)
        End If

        Dim oApp As DeviceApplication = moNewAppBuilder.Build(doc.DocumentElement)

        Dim dEndTime As Date = Now

        'Print Loading time
        Dim dTimeDiff As TimeSpan = dEndTime - dStartTime
        ' Shows the Seconds and Milliseconds parts of the elapsed time, so 1.25 s displays as
        ' "1:250". Minutes are not part of the text.
        CType(DNetBarMngr.Bars(STATUS_BAR_NAME).GetItem(LBL_INFO_STATUS), LabelItem).Text = "Loading Time sec. " & dTimeDiff.Seconds & ":" & dTimeDiff.Milliseconds

        Return oApp
    End Function

    ''' <summary>
    ''' Fills the session's baskets through a short-lived WatchManager bound to the session,
    ''' dispatcher and type builder. From XML it also loads item values and adopts the unit system
    ''' stored there; without XML it builds the default baskets. The type builder reference is
    ''' released at the end.
    ''' </summary>
    Private Sub pLoadBaskets(ByVal sessionNode As XmlNode)
        Dim oWatchManager As New WatchManager()

        moSession.SystemOfMeasure = moUnitsSystem

        oWatchManager.SetSession(moSession)
        oWatchManager.SetDispatcher(moDispatcher)
        oWatchManager.SetTypeBuilder(moTypeBuilder)

        If Not sessionNode Is Nothing Then
            Dim mu As JALBERIO.Common.UoM.MeasureSystem = oWatchManager.LoadFromXml(sessionNode)
            moItemValuesManager.LoadFromXml(sessionNode)
            Me.UnitsSystem = mu
        Else
            oWatchManager.BuildDefault()
        End If

        oWatchManager.SetTypeBuilder(Nothing)
    End Sub

    Private Sub pLoadApplicationSettings(ByVal doc As XmlDocument)

    End Sub


    ''' <summary>
    ''' Rebuilds the three trees from the application: the profile tree with its internal
    ''' connections, the device hardware tree, an extra hardware root for expansion points when any
    ''' XTXPObject is present, and the objects tree. BeginUpdate and EndUpdate suppress repaints
    ''' while the nodes are added.
    ''' </summary>
    Private Sub pShowApplication(ByVal devApp As DeviceApplication)
        Dim Contains_XTXP As Boolean = False

        If Not devApp.AppObjects Is Nothing Then
            For Each o As AppObject In devApp.AppObjects
                If TypeOf o Is XTXPObject Then
                    Contains_XTXP = True
                End If
            Next
        End If

        ' Lets pending window messages, such as repaints, run before the trees are rebuilt.
        System.Windows.Forms.Application.DoEvents()

        tvApplication.BeginUpdate()
        tvProfile.BeginUpdate()
        tvHardware.BeginUpdate()
        tvApplication.Nodes.Clear()
        tvProfile.Nodes.Clear()
        tvHardware.Nodes.Clear()

        Dim oProfileNode As New DeviceProfileNode(devApp.Profile, TAB_NETWORK_NAME)
        oProfileNode.DrawConnections(eConnectMode.eInternal)
        oProfileNode.Expand()
        tvProfile.Nodes.Add(oProfileNode)

        Dim oHWtreeNode As HWProfileNode = New HWProfileNode(CType(devApp.Device, Device), TAB_DEV_HW_NAME)
        oHWtreeNode.DrawConnection(devApp)
        oHWtreeNode.Expand()
        tvHardware.Nodes.Add(oHWtreeNode)

        If Contains_XTXP = True Then
            Dim oExtendedNode As HWProfileNode = New HWProfileNode(devApp, HW_EXTENDED_IOS)
            oExtendedNode.DrawConnection(devApp)

            oExtendedNode.Expand()
            ' Each first-level child of the extended root is expanded as well, so its entries are
            ' visible at once.
            For Each oChildNode As TreeNode In oExtendedNode.Nodes
                oChildNode.Expand()
            Next
            tvHardware.Nodes.Add(oExtendedNode)
        End If

        Dim oAppTreeNode As ApplicationNode = New DeviceApplicationNode(devApp, TAB_OBJS_NAME)
        oAppTreeNode.Expand()
        tvApplication.Nodes.Add(oAppTreeNode)

        tvApplication.EndUpdate()
        tvProfile.EndUpdate()
        tvHardware.EndUpdate()

    End Sub

    ''' <summary>
    ''' Applies the combo box text as the time slice once the dispatcher exists; Convert.ToInt32
    ''' throws FormatException on non-numeric text.
    ''' </summary>
    Private Sub pConfiguration(ByVal oBaseItm As DevComponents.DotNetBar.BaseItem)
        Dim cbxTimeSlice As ComboBoxItem = DirectCast(oBaseItm, ComboBoxItem)

        If moDispatcher IsNot Nothing Then
            moDispatcher.TimeSlice = Convert.ToInt32(cbxTimeSlice.ControlText)
        End If
    End Sub

    ''' <summary>
    ''' Run and Step first pass a chain of checks; each failed check shows a message, re-enables the
    ''' UI and returns. They then compile and load the application if NeedExport is set, write the
    ''' initial inputs if NeedInit is set, start logging and execute the command. Stop is executed
    ''' directly.
    ''' </summary>
    Private Sub pDriveSimulation(ByVal command As eCommand)
        Dim bMandatoryMissing As Boolean

        mLastCommand = command
        If command = eCommand.SimRun Or command = eCommand.SimStep Then
            ' Run locks the UI for the whole run. Step keeps the UI usable but disables Step until
            ' the clock tick handler re-enables it.
            If command = eCommand.SimRun Then
                pEnableUI(False)
            Else
                pEnableUI(True)
                pEnableButtonItem(TOOLBAR_PROCESSOR_NAME, PROCESSOR_BUTTON_STEP, False)
            End If

            ' Unconnected mandatory inputs block the run before anything is compiled.
            bMandatoryMissing = moSession.CheckForMandatoryItems()

            If bMandatoryMissing Then
                MsgBox("There are Mandatory Input not connected in the application. The simulation cannot start.", MsgBoxStyle.Critical, "Error!")
                pEnableUI(True)
                Exit Sub
            End If

            ' Code 1 means profile inputs lack a type and code 2 means hardware inputs do; any
            ' other code lets the run continue.
            Dim insCode As Integer = moSession.AreAllInputTypized()

            Select Case insCode
                Case 1
                    MsgBox("There are profile inputs with undefined Type.", MsgBoxStyle.Exclamation, "Warning!")
                    pEnableUI(True)
                    Exit Sub
                Case 2
                    MsgBox("There are Hw inputs with undefined Type.", MsgBoxStyle.Exclamation, "Warning!")
                    pEnableUI(True)
                    Exit Sub
            End Select
            Dim bCheckSens As Boolean = False
            ' Unsupported sensor types also block the run; the message lists them.
            bCheckSens = moSession.CheckForUnsupportedSensors

            If bCheckSens Then
                MsgBox("This version of FX Simulator doesn't supports this type of sensor:" & Chr(13) & Chr(10) & _
"- Resistance 1660 Ohm" & Chr(13) & Chr(10) & _
"- Resistance 2000 Ohm" & Chr(13) & Chr(10) & _
"- Delta P Voltage", MsgBoxStyle.Exclamation, "Warning!")
                pEnableUI(True)
                Exit Sub
            End If
            Dim iVolatilecount As Integer
            Dim iPermanentCount As Integer
            Dim bCheckBigApplication As Boolean
            ' The call also returns the volatile and permanent interface point counts through its
            ' ByRef arguments, for use in the message.
            bCheckBigApplication = moSession.CheckForBigApplication(iVolatilecount, iPermanentCount)

            If bCheckBigApplication Then
                MsgBox("This version of FX Simulator doesn't supports application with " & Chr(13) & Chr(10) & _
"more than 255 interface points: " & Chr(13) & Chr(10) & _
"- Volatile points  : " & iVolatilecount & Chr(13) & Chr(10) & _
"- Permanent points : " & iPermanentCount & Chr(13) & Chr(10) & _
"Please remove some points and retry. ", MsgBoxStyle.Exclamation, "Warning!")
                pEnableUI(True)
                Exit Sub
            End If
            Dim UnsupportedObj As String

            UnsupportedObj = moSession.CheckForUnsupportedObject()

            ' An empty string means every object is supported; otherwise the string is the warning
            ' to show.
            If UnsupportedObj = "" Then
                If moSession.NeedExport Then
                    ' The export stream is kept on the application and loaded into the dispatcher.
                    ' A non-zero error code is turned into a message by the dispatcher's
                    ' LoadingErrorMsg.
                    Dim sExportStream As String = ApplicationCompiler.ExportDeviceApplication(moTypeBuilder, moSession.Application)
                    CType(moSession.Application, BaseApplication).ExportStream = sExportStream
                    Dim la As eErrorCode

                    la = moDispatcher.LoadApplication(sExportStream, 0)

                    If Not la = 0 Then
                        Dim sErrMsg As String = moDispatcher.LoadingErrorMsg(la)
                        MsgBox(sErrMsg, MsgBoxStyle.Critical, "Error!")
                        Exit Sub
                    End If

                    ' Cleared only after a successful load, so a failed export is retried on the
                    ' next Run or Step.
                    moSession.NeedExport = False
                End If

                ' Cleared once the initial inputs are written, so later runs skip this step.
                If moSession.NeedInit Then
                    pInitSimulation()
                    moSession.NeedInit = False
                End If


                ' Logging starts on the watches of the default basket, and the start time it
                ' returns is passed to the dispatcher.
                Dim moStart As Date = moLoggerMngr.StartLogging(moSession.WatchBaskets.DefaultBasket.Watches)
                moDispatcher.SetStartTime(moStart)

                moDispatcher.Execute(command)

            Else
                MessageBox.Show(UnsupportedObj, "Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                pEnableUI(True)

            End If
        ElseIf command = eCommand.SimStop Then
            ' Stop is sent without any checks, and the UI is re-enabled at once.
            moDispatcher.Execute(command)
            pEnableUI(True)
        Else
            MsgBox("FrmMain_pDriveSimulation: command unknow")
        End If
    End Sub

    ''' <summary>
    ''' Pushes the current value of every exported input NV and every exported CP of the profile to
    ''' the dispatcher. Without a profile, nothing is written.
    ''' </summary>
    Private Sub pInitSimulation()
        Dim oProf As DeviceProfile = moSession.Application.Profile

        If Not oProf Is Nothing Then
            For Each oDeviceNV As DeviceNV In oProf.NVs
                If oDeviceNV.Direction = JALBERIO.Common.Items.eDirection.Input AndAlso oDeviceNV.IsExported Then
                    moDispatcher.WriteInput(oDeviceNV)
                End If
            Next

            For Each oDeviceCP As DeviceCP In oProf.CPs
                If oDeviceCP.IsExported Then
                    moDispatcher.WriteInput(oDeviceCP)
                End If
            Next
        End If

    End Sub

    Private Sub pCompileApplication()
        Dim oExpGen As New ExportGenerator(moTypeBuilder)
        Dim oSave As New SaveFileDialog

        With oSave
            .Title = "Save the logger file of compilation"
            .Filter = "Logger Files (*.txt)|*.txt"
        End With

        If oSave.ShowDialog() = DialogResult.OK Then
            Dim oApp As DeviceApplication = moSession.Application
            Dim sExportStream As String = ApplicationCompiler.ExportDeviceApplication(moTypeBuilder, oApp)
            oExpGen.Log(oSave.FileName, sExportStream)
        End If
    End Sub

    ''' <summary>
    ''' Opens the type selector: for a profile DeviceItem it uses the type builder, and for an
    ''' AIPort the signal types of the current device; other items get no form. On OK, the new type
    ''' is written to the dispatcher, any existing watch on the item is removed, the tree icon is
    ''' refreshed, and the session is marked for export and save.
    ''' </summary>
    Private Sub pSetType(ByVal item As JALBERIO.FX.ISimulableItem)
        Dim bIsFromProfile As Boolean
        Dim oTypeForm As FrmSelectType = Nothing

        If TypeOf (item) Is DeviceItem Then
            oTypeForm = New FrmSelectType(item, moTypeBuilder)
            bIsFromProfile = True
        ElseIf TypeOf (item) Is AIPort Then
            Dim doc As DeviceBuilder = New XmlDeviceBuilder(maPaths(DEVICES_PATH_INDEX))
            Dim sig As SignalTypes = doc.BuildSignals(moTypeBuilder, CType(moSession.Application.Device, BaseDevice).Name)

            oTypeForm = New FrmSelectType(item, sig)
        End If

        If Not oTypeForm Is Nothing AndAlso oTypeForm.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Dim watch2Rem As Watch = moWatchMngr.GetWatch(item)

            moDispatcher.WriteInput(CType(item, JALBERIO.FX.ISimulableInput))
            moItemValuesManager.ResetAllChangedItems(moDispatcher)

            If watch2Rem IsNot Nothing Then
                moWatchMngr.RemoveWatch(item, ItemValuesManager.RetrieveSimulDir(item))
            End If

            Dim t As TreeNode
            If bIsFromProfile Then
                t = pRetrieveNode(Me.tvProfile.Nodes, item)
                CType(t, BaseItemNode).RefreshIcon()
            Else
                ' Hardware tree nodes hold HWPorts, so the SWPort is mapped back to one before the
                ' tree is searched.
                Dim hwp As HWPort = pRetrieveHWPort(moSession.Application.Device, CType(item, SWPort))
                t = pRetrieveNode(Me.tvHardware.Nodes, hwp)
                CType(t, BasePortNode).RefreshIcon()
            End If

            moSession.NeedExport = True
            moSession.NeedSave = True
        End If
    End Sub

    ''' <summary>
    ''' Opens the editor that FormManager picks for the item's type and the current unit system. On
    ''' OK, the value is set, a watch is added in the current basket when none exists and addToWatch
    ''' is True, the watch shows the new value, and the change is recorded for saving.
    ''' </summary>
    Private Sub pSetValue(ByVal item As JALBERIO.FX.ISimulableInput, ByVal addToWatch As Boolean)
        Dim oFrm As New Form
        Dim uft As IFormEditor

        Dim ty As AbstractType = item.GetTypeInfo()

        uft = FormManager.GetEditor(moUnitsSystem, ty, item.GetValue())
        uft.ShowEditor()

        If uft.DialogResult = System.Windows.Forms.DialogResult.OK Then
            item.SetValue(uft.Value)
            'update item and watch value
            If (moWatchMngr.ExistWatch(item, moWatchMngr.CurrentBasket.Key) = False) Then
                If addToWatch Then
                    moWatchMngr.AddWatch(item, eSimulDir.Input)
                End If
                moWatchMngr.UpdateWatch(item, eSimulDir.Input)
            Else
                moWatchMngr.UpdateWatch(item, eSimulDir.Input)
            End If

            moItemValuesManager.ChangeItemValue(item)

        End If
        CType(uft, Form).Dispose()

        moSession.NeedSave = True
    End Sub

    ''' <summary>
    ''' Prepares the item before the output watch is added: a non-field Output first goes through
    ''' the type dialog, AO and DO ports are reset to their defaults, and a numeric value is
    ''' switched to the current unit system.
    ''' </summary>
    Private Sub pAddWatch(ByVal item As JALBERIO.FX.ISimulableOutput)

        If TypeOf item Is Output Then

            Dim o As Output = CType(item, Output)
            If Not o.IsFieldItem Then
                pSetType(o)
            End If

        ElseIf TypeOf item Is AOPort Or TypeOf item Is DOPort Then
            Dim c As SWPort = CType(item, SWPort)

            c.ResetToDefault()
        End If

        Dim v As Value = ItemValuesManager.GetItemValue(item)

        If TypeOf v Is NumericValue Then
            Dim nv As NumericValue = CType(v, NumericValue)

            nv.System = moUnitsSystem
        End If

        moWatchMngr.AddWatch(item, eSimulDir.Output)
    End Sub

    ''' <summary>
    ''' Asks the dispatcher for the item's value straight away and shows it when one comes back; the
    ''' mutex keeps concurrent requests apart.
    ''' </summary>
    Private Sub pAddInstantWatch(ByVal item As JALBERIO.FX.ISimulableOutput)
        delMutex.WaitOne()

        If Not item Is Nothing Then
            Dim val As Value = moDispatcher.AddWatch(item, eWatchMode.InstantWatching)
            If Not val Is Nothing Then
                MsgBox("RetValue!" & CType(val, NumericValue).ToString)
            End If
        End If
        delMutex.ReleaseMutex()
    End Sub
#End Region

#Region " UI Loading "
    ''' <summary>
    ''' Sizes the form to the primary screen's working area and docks the windows as fractions of
    ''' it. With a 1920 x 1040 area, the tabs start at 320 x 86, the application window becomes 480
    ''' x 86, the details window 480 x 260, the logger 1920 x 173 and the graphic window 1920 x 520.
    ''' </summary>
    Private Sub pLayoutForm()
        Me.Size = Screen.PrimaryScreen.WorkingArea.Size

        Dim oWinFrm As New LayoutManager(DNetBarMngr)
        Me.moApplBar = oWinFrm.BuildWindow(APP_WINDOW_NAME, False)
        oWinFrm.DockWindow(APP_WINDOW_NAME, eDockSide.Left)

        '--------DOCK WINDOW APP-------------
        Dim oTabSize As New Drawing.Size((Me.Size.Width \ 6), (Me.Size.Height \ 12))

        oWinFrm.AddTab(APP_WINDOW_NAME, TAB_NETWORK_NAME, Me.ImgLstNetBar.Images(TAB_NETWORK_ICON_INDEX), Me.tvProfile, oTabSize)
        oWinFrm.AddTab(APP_WINDOW_NAME, TAB_OBJS_NAME, Me.ImgLstNetBar.Images(TAB_OBJS_ICON_INDEX), Me.tvApplication, Nothing)
        oWinFrm.AddTab(APP_WINDOW_NAME, TAB_HW_NAME, Me.ImgLstNetBar.Images(TAB_HW_ICON_INDEX), Me.tvHardware, Nothing)

        oTabSize = New Drawing.Size((Me.Size.Width \ 4), (Me.Size.Height \ 12))
        oWinFrm.SetSize(APP_WINDOW_NAME, oTabSize)

        '-----------END--------------------

        '------------------WATCH LIST VIEW-----------------
        Dim wlsDock As Panel = New Panel()
        Me.Controls.Add(wlsDock)

        With wlsDock
            .Dock = System.Windows.Forms.DockStyle.Fill
            .BringToFront()
        End With

        ' The watch list fills the panel that takes the client area left between the docked bars,
        ' and this assignment attaches the watch manager's event handlers.
        Me.moWatchMngr = New NewUIWatchManager(wlsDock)

        '--------------------------DOCK WINDOW DETAILS ENTITY-------------
        Dim oDetailViewSize As New Drawing.Size((Me.Size.Width \ 4), (Me.Size.Width \ 4))
        moDetailMngr = New UIDetailManager(oWinFrm, oDetailViewSize)

        Dim oDockPosition As Byte
        Dim oTabPosition As Integer = (Me.Size().Height \ 5)
        oWinFrm.DockWindow(moDetailMngr.WindowName, eDockSide.Right, oDockPosition, oTabPosition)

        oDetailViewSize = New Drawing.Size((Me.Size.Width \ 4), (Me.Size.Height \ 4))
        oWinFrm.SetSize(moDetailMngr.WindowName, oDetailViewSize)

        ' Visibility is restored from the saved flags, and the View menu check is set to match.
        moDetailMngr.Visible = moConfigParameters.DetailsVisible
        SetMenuChecked(VIEW_BUTTON_DETAILS_WINDOW, moDetailMngr.Visible)
        '---------------END-------------------------------------------

        '------------------------------DOCK WINDOW LOGGER CENTER----------------
        Dim oViewSize As New Drawing.Size(Me.Size.Width - 15, (Me.Size.Height \ 8))

        ' SavingSettings supplies the number of time frames the logger keeps; when that limit is
        ' reached, the MaxDataReached event runs pSave4Frames.
        moLogSavingOpt = New SavingSettings("C:\TEMPiuri\")
        moLoggerMngr = New UILoggerManager(oWinFrm, oViewSize, moLogSavingOpt.NumericTimeFrames)

        AddHandler moLoggerMngr.MaxDataReached, AddressOf pSave4Frames

        oDockPosition = 1
        oWinFrm.DockWindow(moLoggerMngr.WindowName, eDockSide.Bottom, oDockPosition)
        oViewSize = New Drawing.Size(Me.Size.Width, (Me.Size.Height \ 6))
        oWinFrm.SetSize(moLoggerMngr.WindowName, oViewSize)

        moLoggerMngr.Visible = moConfigParameters.LoggerVisible
        SetMenuChecked(VIEW_BUTTON_LOGGER_WINDOW, moLoggerMngr.Visible)
        '---------------END--------------------------------------------------

        If (mbEnableGraphic) Then
            ' The graphic window is built only when _readSettings enabled it. It shares the
            ' logger's session and docks at bottom position 0.
            oViewSize = New Drawing.Size(Me.Size.Width, (Me.Size.Height \ 8))
            moGraphMngr = New UIGraphicManager(moLoggerMngr.Session, oWinFrm, oViewSize)


            oDockPosition = 0
            oWinFrm.DockWindow(moGraphMngr.WindowName, eDockSide.Bottom, oDockPosition)

            oViewSize = New Drawing.Size(Me.Size.Width, (Me.Size.Height \ 2))
            oWinFrm.SetSize(moGraphMngr.WindowName, oViewSize)
            '---------------END--------------------------------------------------
        End If

        ' The status icon and simulation time labels draw their image to the right of their text.
        Dim oLable As LabelItem = CType(Me.DNetBarMngr.Bars(STATUS_BAR_NAME).Items(LBL_SIMULATION_STATUS), LabelItem)
        oLable.ImagePosition = eImagePosition.Right

        oLable = CType(Me.DNetBarMngr.Bars(STATUS_BAR_NAME).Items(LBL_SIMULATION_TIME), LabelItem)
        oLable.ImagePosition = eImagePosition.Right
    End Sub
#End Region

#Region " Details Events "
    ''' <summary>
    ''' A value changed in the details pane is written to the dispatcher at once, shown in its
    ''' watch, marked for saving and recorded in the item values manager.
    ''' </summary>
    Private Sub moDetailMngr_ItemValueModified(ByVal item As JALBERIO.FX.ISimulableInput) Handles moDetailMngr.ItemValueModified
        moDispatcher.WriteInput(item)
        moWatchMngr.UpdateWatch(item, eSimulDir.Input)
        moSession.NeedSave = True

        moItemValuesManager.ChangeItemValue(item)
    End Sub

    Private Sub moDetailMngr_ItemValueVisualized(ByVal item As JALBERIO.FX.ISimulableItem) Handles moDetailMngr.ItemValueVisualized
        If TypeOf item Is IApplicationItem Then
            Dim ItmTmp As IApplicationItem = CType(item, IApplicationItem)
            If (ItmTmp.Direction = eDirection.Output) Then
            End If
        End If

    End Sub

#End Region

#Region " Profile Events "
    Private Sub tvProfile_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tvProfile.DoubleClick
    End Sub

    ''' <summary>
    ''' Starts a copy drag of a connected profile item; a field item counts as connected when its
    ''' root item is. A numeric value is first switched to the current unit system, and items
    ''' without a type or with a custom special type are not dragged.
    ''' </summary>
    Private Sub tvProfile_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tvProfile.MouseMove
        If (e.Button = MouseButtons.Left) Then     'Chiamo la DoDragDrop se ho premuto il tasto sinistro del mouse
            Dim bIsMasterConnected As Boolean = False

            'Eseguo la procedura solo se il muose è in corrispondenza di un Item
            Dim mynode As TreeNode = Me.tvProfile.GetNodeAt(e.X, e.Y)
            Me.tvProfile.SelectedNode = mynode

            Dim oItem As Object = pRetrieveItem(mynode)
            If TypeOf oItem Is DeviceItem Then
                Dim oDevItem As DeviceItem = CType(oItem, DeviceItem)

                'Aggiungo la logica per l'unità di misura
                If TypeOf oDevItem.Value Is NumericValue Then
                    DirectCast(oDevItem.Value, NumericValue).System = moUnitsSystem
                End If

                If oDevItem.IsFieldItem Then
                    bIsMasterConnected = CType(oDevItem.RetrieveRoot(), JALBERIO.FX.Profiles.DeviceItem).IsConnected
                Else
                    bIsMasterConnected = oDevItem.IsConnected
                End If

                If bIsMasterConnected Then
                    moItem = CType(oDevItem, JALBERIO.FX.ISimulableItem)

                    If moItem.GetTypeInfo IsNot Nothing AndAlso JALBERIO.Common.Types.SNVTTypeBuilder.GetSpecialType(moItem.GetTypeInfo) <> eSpecialType.Custom Then
                        tvProfile.DoDragDrop(moItem, DragDropEffects.Copy)
                    End If

                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Right click opens the context menu for a connected profile item, using the same root rule
    ''' for field items as the drag. Left click shows the item in the details pane.
    ''' </summary>
    Private Sub tvProfile_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tvProfile.MouseUp
        Dim bIsMasterConnected As Boolean = False

        pResetSelectedNode(tvProfile)

        '-----------------------------------------------------------------------------------------------
        '   The function 'GetNodeAt(e.X, e.Y)' returns the node corresponding to the provided point. If
        '   there's not any node the result's 'Nothing'.
        '-----------------------------------------------------------------------------------------------
        Dim oSelectedNode As TreeNode = Me.tvProfile.GetNodeAt(e.X, e.Y)
        If oSelectedNode Is Nothing Then Return
        Me.tvProfile.SelectedNode = oSelectedNode

        Dim oItem As Object = pRetrieveItem(oSelectedNode)
        If Not oItem Is Nothing Then

            If (e.Button = MouseButtons.Right) Then
                If TypeOf oItem Is JALBERIO.FX.Profiles.DeviceItem Then

                    Dim oDeviceItem As DeviceItem = CType(oItem, DeviceItem)

                    If TypeOf oDeviceItem.Value Is NumericValue Then
                        DirectCast(oDeviceItem.Value, JALBERIO.Common.Types.NumericValue).System = moUnitsSystem
                    End If

                    If oDeviceItem.IsFieldItem Then
                        bIsMasterConnected = CType(oDeviceItem.RetrieveRoot(), JALBERIO.FX.Profiles.DeviceItem).IsConnected
                    Else
                        bIsMasterConnected = oDeviceItem.IsConnected
                    End If

                    If bIsMasterConnected Then     'Aggiunta caricamento solo degli oggetti aventi il master
                        moItem = CType(oDeviceItem, JALBERIO.FX.ISimulableItem)
                        pEnableContextMenu(moItem, ItemValuesManager.RetrieveSimulDir(moItem))
                    End If
                End If
            ElseIf (e.Button = MouseButtons.Left) Then
                If TypeOf oItem Is DeviceItem Then
                    Dim oItm As DeviceItem = CType(oItem, DeviceItem)

                    moDetailMngr.ShowDetail(oItm, Nothing)
                End If
            End If
        End If
    End Sub
#End Region

#Region " Hardware Events "

    Private Sub tvHardware_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tvHardware.DoubleClick

    End Sub

    ''' <summary>
    ''' A drag from the hardware tree carries the software port that matches the hardware port or
    ''' expansion point under the cursor. Nothing is dragged when no port matches.
    ''' </summary>
    Private Sub tvHardware_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tvHardware.MouseMove
        If (e.Button = MouseButtons.Left) Then     'Chiamo la DoDragDrop se ho premuto il tasto sinistro del mouse
            Dim oSwPort As SWPort = Nothing

            Dim oHWPort As HWPort = Nothing
            Dim oXPPoint As XPPoint = Nothing

            pResetSelectedNode(tvHardware)

            'Eseguo la procedura solo se il muose è in corrispondenza di un Item
            Dim mynode As TreeNode = Me.tvHardware.GetNodeAt(e.X, e.Y)

            If mynode Is Nothing Then Return

            Me.tvHardware.SelectedNode = mynode

            Dim sNodeType As String = mynode.GetType.ToString()
            ' Node kinds are told apart by their full type name as text, so renaming or moving
            ' HWPortNode or xpPointNode would stop these branches from matching.
            If sNodeType = "JALBERIO.FX.UI.HWPortNode" Then
                oHWPort = CType(pRetrieveItem(mynode), HWPort)
            ElseIf sNodeType = "JALBERIO.FX.UI.xpPointNode" Then
                oXPPoint = CType(pRetrieveItem(mynode), XPPoint)
            End If

            If Not oHWPort Is Nothing Then
                oSwPort = pRetrieveSwPort(moSession.Application, oHWPort)
            End If

            If Not oXPPoint Is Nothing Then
                oSwPort = pRetrieveSwPort(moSession.Application, oXPPoint)
            End If

            moItem = oSwPort
            If Not moItem Is Nothing Then
                tvHardware.DoDragDrop(moItem, DragDropEffects.Copy)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Right click on a hardware port or expansion point opens the context menu for its software
    ''' port. Left click shows either the hardware port together with its software port, or the
    ''' expansion point alone, in the details pane.
    ''' </summary>
    Private Sub tvHardware_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tvHardware.MouseUp
        Dim oHWPort As HWPort = Nothing
        Dim oSwPort As SWPort
        Dim oXPppoint As XPPoint = Nothing

        pResetSelectedNode(tvHardware)

        Dim oSelectedNode As TreeNode = Me.tvHardware.GetNodeAt(e.X, e.Y)
        If oSelectedNode Is Nothing Then Return
        Me.tvHardware.SelectedNode = oSelectedNode

        Dim sNodeType As String = oSelectedNode.GetType.ToString()
        If sNodeType = "JALBERIO.FX.UI.HWPortNode" Then
            oHWPort = CType(pRetrieveItem(oSelectedNode), HWPort)
        ElseIf sNodeType = "JALBERIO.FX.UI.xpPointNode" Then
            oXPppoint = CType(pRetrieveItem(oSelectedNode), XPPoint)
        End If

        If Not oHWPort Is Nothing Then

            If (e.Button = MouseButtons.Right) Then
                oSwPort = pRetrieveSwPort(moSession.Application, oHWPort)

                moItem = oSwPort
                pEnableContextMenu(moItem, ItemValuesManager.RetrieveSimulDir(moItem))

            ElseIf (e.Button = MouseButtons.Left) Then
                oSwPort = pRetrieveSwPort(moSession.Application, oHWPort)

                moDetailMngr.ShowDetail(oHWPort, oSwPort)
            End If
        End If

        If Not oXPppoint Is Nothing Then

            If (e.Button = MouseButtons.Right) Then

                oSwPort = pRetrieveSwPort(moSession.Application, oXPppoint)

                moItem = oSwPort
                pEnableContextMenu(moItem, ItemValuesManager.RetrieveSimulDir(moItem))

            ElseIf (e.Button = MouseButtons.Left) Then
                moDetailMngr.ShowDetail(oXPppoint, Nothing)
            End If
        End If
    End Sub

#End Region

#Region " Application Events "
    Private Sub tvApplication_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tvApplication.DoubleClick

    End Sub

    ''' <summary>
    ''' Drags application items that are simulable, are not inputs and do not have a custom type.
    ''' oBaseItem is declared Object, so its Value is read through late binding.
    ''' </summary>
    Private Sub tvApplication_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tvApplication.MouseMove
        If (e.Button = MouseButtons.Left) Then     'Chiamo la DoDragDrop se ho premuto il tasto sinistro del mouse
            pResetSelectedNode(tvApplication)          'Eseguo la procedura solo se il muose è in corrispondenza di un Item
            Dim mynode As TreeNode = Me.tvApplication.GetNodeAt(e.X, e.Y)
            If mynode Is Nothing Then Return

            Me.tvApplication.SelectedNode = mynode

            Dim oItem As Object = pRetrieveItem(mynode)
            If TypeOf oItem Is JALBERIO.Common.Items.IApplicationItem Then
                Dim oBaseItem As Object = oItem

                If TypeOf oBaseItem.Value Is NumericValue Then
                    Dim tmpVal As NumericValue = DirectCast(oBaseItem.Value, NumericValue)

                    tmpVal.System = moUnitsSystem
                End If

                If TypeOf oBaseItem Is JALBERIO.FX.ISimulableItem Then
                    If TypeOf oBaseItem Is Input Then Return
                    moItem = CType(oBaseItem, JALBERIO.FX.ISimulableItem)

                    Dim tInf As AbstractType = moItem.GetTypeInfo()

                    If JALBERIO.Common.Types.SNVTTypeBuilder.GetSpecialType(tInf) <> eSpecialType.Custom Then
                        tvApplication.DoDragDrop(moItem, DragDropEffects.Copy)
                    End If

                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Unit-dependent attributes get the current unit system first. Right click opens the context
    ''' menu for simulable application items that are not inputs, and left click shows any item in
    ''' the details pane.
    ''' </summary>
    Private Sub tvApplication_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tvApplication.MouseUp
        pResetSelectedNode(tvApplication)
        Dim nodeSel As TreeNode = Me.tvApplication.GetNodeAt(e.X, e.Y)

        If nodeSel Is Nothing Then Return

        Me.tvApplication.SelectedNode = nodeSel

        Dim oItem As Object = pRetrieveItem(nodeSel)
        If Not oItem Is Nothing Then

            If TypeOf oItem Is JALBERIO.FX.Objects.UnitDependentAttribute Then
                Dim uda As JALBERIO.FX.Objects.UnitDependentAttribute = CType(oItem, JALBERIO.FX.Objects.UnitDependentAttribute)
                If TypeOf uda.Value Is NumericValue Then
                    DirectCast(uda.Value, JALBERIO.Common.Types.NumericValue).System = moUnitsSystem
                End If
            End If

            If (e.Button = MouseButtons.Right) Then
                If TypeOf oItem Is JALBERIO.Common.Items.IApplicationItem Then
                    Dim bTemp As Object = oItem

                    If TypeOf bTemp.Value Is NumericValue Then
                        DirectCast(bTemp.Value, NumericValue).System = moUnitsSystem
                    End If

                    If TypeOf bTemp Is JALBERIO.FX.ISimulableItem Then
                        If TypeOf bTemp Is Input Then Exit Sub
                        moItem = CType(bTemp, JALBERIO.FX.ISimulableItem)

                        pEnableContextMenu(moItem, ItemValuesManager.RetrieveSimulDir(moItem))
                    End If
                End If
            ElseIf (e.Button = MouseButtons.Left) Then
                moDetailMngr.ShowDetail(oItem, Nothing)
            End If
        End If
    End Sub
#End Region

#Region " Refresh State Treeview "
    ''' <summary>
    ''' Restores the default colours of the current selection only; nodes highlighted elsewhere keep
    ''' their colours.
    ''' </summary>
    Private Sub pResetSelectedNode(ByVal oTreeView As TreeView)
        If Not oTreeView.SelectedNode Is Nothing Then
            Dim oSelectedNode As TreeNode = oTreeView.SelectedNode

            oSelectedNode.BackColor = System.Drawing.Color.Empty
            oSelectedNode.ForeColor = System.Drawing.Color.Empty
        End If
    End Sub

    Private Sub pSelectTargets(ByVal oSource As JALBERIO.FX.ISource, ByVal oTreeView As TreeView)
        Dim oNode As TreeNode

        For Each oNode In oTreeView.Nodes
            pFindTargetNodes(oSource, oNode)
        Next
    End Sub

    ''' <summary>
    ''' Recursively colours every descendant of the root whose item is a target of the source (red
    ''' on yellow) and makes it the selected node of tvApplication. All other nodes get the default
    ''' colours.
    ''' </summary>
    Private Sub pFindTargetNodes(ByVal oSource As JALBERIO.FX.ISource, ByVal oRootNode As TreeNode)
        Dim oTarget As JALBERIO.FX.ITarget
        Dim oNode As TreeNode

        For Each oTarget In oSource.Targets
            For Each oNode In oRootNode.Nodes
                If (oTarget Is pRetrieveItem(oNode)) Then
                    oNode.BackColor = Color.Yellow
                    oNode.ForeColor = Color.Red

                    tvApplication.SelectedNode = oNode
                Else
                    oNode.BackColor = System.Drawing.Color.Empty
                    oNode.ForeColor = System.Drawing.Color.Empty
                End If
                pFindTargetNodes(oSource, oNode)
            Next
        Next
    End Sub

    Private Sub pSelectSource(ByVal oTarget As JALBERIO.FX.ITarget, ByVal oTreeView As TreeView)
        Dim oNode As TreeNode

        For Each oNode In oTreeView.Nodes
            pFindSourceNode(oTarget, oNode)
        Next
    End Sub

    ''' <summary>
    ''' Searches depth first: nodes visited before the source's node get the default colours, and
    ''' the matching node is highlighted and selected in tvApplication, which ends the search at
    ''' that level.
    ''' </summary>
    Private Sub pFindSourceNode(ByVal oTarget As JALBERIO.FX.ITarget, ByVal oRootNode As TreeNode)
        Dim oNode As TreeNode

        For Each oNode In oRootNode.Nodes
            If (oTarget.Source Is pRetrieveItem(oNode)) Then
                oNode.BackColor = Color.Yellow
                oNode.ForeColor = Color.Red

                tvApplication.SelectedNode = oNode
                Return
            End If

            oNode.BackColor = System.Drawing.Color.Empty
            oNode.ForeColor = System.Drawing.Color.Empty

            pFindSourceNode(oTarget, oNode)
        Next
    End Sub

    ''' <summary>
    ''' Depth-first search by reference equality of each node's item. A match among the given nodes
    ''' is returned at once. A match found in a child subtree is remembered while later siblings are
    ''' still searched, so a later subtree's match replaces an earlier one. Returns Nothing when no
    ''' node matches.
    ''' </summary>
    Private Function pRetrieveNode(ByVal nodes As TreeNodeCollection, ByVal item As Object) As TreeNode
        Dim retNode As TreeNode = Nothing

        For Each tn As TreeNode In nodes
            Dim nodeIt As Object = pRetrieveItem(tn)
            If nodeIt IsNot Nothing AndAlso nodeIt Is item Then
                Return tn
            End If

            Dim dummy As TreeNode = pRetrieveNode(tn.Nodes, item)
            If dummy IsNot Nothing Then
                retNode = dummy
            End If
        Next

        Return retNode
    End Function
#End Region

#Region " Context Menu "
    ''' <summary>
    ''' Rebuilds the tree context menu for an item and pops it up at the cursor only when some entry
    ''' applies. Remove Watch appears when the item has a watch, and Set Type appears for device
    ''' items and AI ports without a fixed type while not running. Inputs get Set Value Only when
    ''' writable, plus Set Value when also unwatched and not custom; outputs and in/out items get
    ''' Add Watch. An item without type info gets Add Watch only if it is an Output.
    ''' </summary>
    Private Sub pEnableContextMenu(ByVal item As JALBERIO.FX.ISimulableItem, ByVal simulDir As eSimulDir)
        Dim oEnableMenu As Boolean = False
        Dim hasWatch As Boolean
        Dim isWritable As Boolean = True

        Dim cntx As ButtonItem = CType(DNetBarMngr.ContextMenus(BTN_CNTX_MENU), ButtonItem)
        Dim ctxItem As ButtonItem

        For Each ctxItem In cntx.SubItems
            ctxItem.Visible = False
        Next

        If item Is Nothing Then
            Exit Sub
        End If

        hasWatch = moWatchMngr.ExistWatch(item)

        If hasWatch Then
            cntx.SubItems(BTN_REMOVE_WATCH).Visible = True
        End If

        If TypeOf (item) Is JALBERIO.FX.Profiles.DeviceItem Then
            Dim devItem As JALBERIO.FX.Profiles.DeviceItem = CType(item, DeviceItem)
            If (Not devItem.HasFixedType And moDispatcher.SimStatus <> eDispState.SimRun) Then
                cntx.SubItems(BTN_SET_TYPE).Visible = True
                oEnableMenu = True
            End If

        ElseIf TypeOf (item) Is AIPort And moDispatcher.SimStatus <> eDispState.SimRun Then
            Dim aip As AIPort = CType(item, AIPort)
            If Not aip.HasFixedType Then
                cntx.SubItems(BTN_SET_TYPE).Visible = True
                ' An AI port whose type can change counts as writable only once its type has been
                ' set externally.
                isWritable = aip.IsTypeExternallySet
                oEnableMenu = True
            End If
        End If

        Dim tp As AbstractType = item.GetTypeInfo

        If (Not tp Is Nothing) Then
            Dim specialType As eSpecialType = JALBERIO.Common.Types.SNVTTypeBuilder.GetSpecialType(tp)

            'Structured NVTs get no menu entries here.
            If Not (TypeOf item.GetTypeInfo Is StructType AndAlso specialType <> eSpecialType.Custom) Then
                cntx.SubItems(BTN_INSTANT_WATCH).Visible = False
                oEnableMenu = True

                Select Case simulDir
                    Case eSimulDir.Input
                        'Enable 'SetValue' only:
                        '1. If the item is writable.
                        '2. If has not a watch.
                        If isWritable Then
                            If (Not hasWatch AndAlso specialType <> eSpecialType.Custom) Then
                                cntx.SubItems(BTN_SET_VALUE).Visible = True
                            End If

                            cntx.SubItems(BTN_SET_VALUEONLY).Visible = True
                        End If

                        oEnableMenu = True

                    Case eSimulDir.Output, eSimulDir.InpOut  'Output or On-Line
                        cntx.SubItems(BTN_ADD_WATCH).Visible = True
                        oEnableMenu = True
                End Select
            End If
        Else
            If TypeOf item Is Output Then
                cntx.SubItems(BTN_ADD_WATCH).Visible = True
                oEnableMenu = True

            End If
        End If

        If oEnableMenu Then
            cntx.Popup(System.Windows.Forms.Cursor.Position())
        End If
    End Sub

#End Region

#Region " Port Manipulation "
    ''' <summary>
    ''' Finds the software port with the same channel, direction and type as a hardware port. The
    ''' first match wins, and Nothing is returned when none matches.
    ''' </summary>
    Private Function pRetrieveSwPort(ByVal app As JALBERIO.FX.Applications.DeviceApplication, ByVal oHWPort As HWPort) As SWPort
        For Each sw As SWPort In app.Ports
            ' VB's And evaluates all three comparisons for every port.
            If sw.NumChannel = oHWPort.NumChannel And sw.Direction = oHWPort.Direction And sw.Type = oHWPort.Type Then
                Return sw
            End If
        Next

        Return Nothing
    End Function


    Private Function pRetrieveHWPort(ByVal device As JALBERIO.FX.Devices.Device, ByVal oSWPort As SWPort) As HWPort
        For Each hp As HWPort In device.HWPorts
            If oSWPort.NumChannel = hp.NumChannel And oSWPort.Direction = hp.Direction And oSWPort.Type = hp.Type Then
                Return hp
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' The same lookup for an expansion point, whose AppIndex plays the role of the channel and
    ''' whose PointType plays that of the type.
    ''' </summary>
    Private Function pRetrieveSwPort(ByVal app As JALBERIO.FX.Applications.DeviceApplication, ByVal oXPpoint As XPPoint) As SWPort
        For Each sw As SWPort In app.Ports
            If sw.NumChannel = oXPpoint.AppIndex And sw.Direction = oXPpoint.Direction And sw.Type = oXPpoint.PointType Then
                Return sw
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Searches every expansion point of every XTXP object, module by module, and returns the first
    ''' whose index, direction and type match the software port.
    ''' </summary>
    Private Function pRetrieveXPPoint(ByVal app As JALBERIO.FX.Applications.DeviceApplication, ByVal oSWPort As SWPort) As XPPoint
        For Each oAppObject As AppObject In app.AppObjects
            If TypeOf oAppObject Is XTXPObject Then
                Dim oXTXP As XTXPObject = CType(oAppObject, XTXPObject)
                If Not oXTXP Is Nothing Then
                    For Each oModule As XPModule In oXTXP.ExpModules
                        For Each oPoint As XPPoint In oModule.XPPoints
                            If oSWPort.NumChannel = oPoint.AppIndex And oPoint.Direction = oSWPort.Direction And oPoint.PointType = oSWPort.Type Then
                                Return oPoint
                            End If
                        Next
                    Next
                End If
            End If
        Next

        Return Nothing
    End Function

#End Region

#Region " Menu Manipulation "
    ''' <summary>
    ''' Matches exactly and case-sensitively: "SI" and "US" map to their systems, while "si" or ""
    ''' throws InvalidOperationException.
    ''' </summary>
    Private Function pGetMesurementSystem(ByVal msStr As String) As MeasureSystem
        Dim oSystem As MeasureSystem = MeasureSystem.SI

        Select Case msStr
            Case "SI"
                oSystem = MeasureSystem.SI
            Case "US"
                oSystem = MeasureSystem.US
            Case Else
                Throw New InvalidOperationException("The param 'measureSystem' can assume the values 'SI' or 'US'")
        End Select

        Return oSystem
    End Function

    ''' <summary>
    ''' Opens the rate form modelessly with the dispatcher, so the main window stays usable.
    ''' </summary>
    Private Sub pSelectRate()
        Dim frmRate1 As Form = New FrmRate(moDispatcher)
        frmRate1.Show()
    End Sub


    ''' <summary>
    ''' Edits the log saving options in a modal dialog. Afterwards the logger threshold becomes the
    ''' configured time-frame count, or -1 when saving is off.
    ''' </summary>
    Private Sub pLoadSettings()
        If moLogSavingOpt Is Nothing Then
            moLogSavingOpt = New SavingSettings("C:\")
        End If

        Dim stgf As Form = New FrmSettings(moLogSavingOpt)
        stgf.ShowDialog()

        If moLogSavingOpt.SaveEnabled Then
            moLoggerMngr.SavingThreshold(moLogSavingOpt.NumericTimeFrames)
        Else
            moLoggerMngr.SavingThreshold(-1)
        End If
    End Sub

    ''' <summary>
    ''' Shows the unit selector, applies its choice everywhere through the UnitsSystem setter and
    ''' refreshes the watch units. The session is marked dirty only when the system actually
    ''' changed.
    ''' </summary>
    Private Sub pLoadUnits()
        Dim oldSystem As MeasureSystem = UnitsSystem
        Dim unt As JALBERIO.Common.Types.UI.FrmUnits = New JALBERIO.Common.Types.UI.FrmUnits(moUnitsSystem)

        CType(unt, Form).ShowDialog()
        UnitsSystem = unt.UnitOfMeasure
        moWatchMngr.RefreshUnit(UnitsSystem)

        If oldSystem <> UnitsSystem Then
            moSession.NeedSave = True
        End If
    End Sub
#End Region

#Region " Settings read from the App.Config file "

    ''' <summary>
    ''' Resolves the framework folder and the five loader paths. appSettings override the defaults
    ''' only when the config has at least one entry; the folder is then the setting combined with
    ''' startupPath, or with the assembly folder when startupPath is Nothing.
    ''' </summary>
    Private Sub _readSettings(ByVal mode As StartupMode, ByVal startupPath As String)

        Dim fxframeworkdbFolder As String = startupPath
        Dim managerLoggererProgId As String = "1"
        Dim graphicProgId As String = "1"

        Dim assemblyDir As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)

        'Load startup parameters from 'app.config' file
        'these parameters has lower priority over passed ones
        If (System.Configuration.ConfigurationManager.AppSettings.Count > 0) Then
            If (fxframeworkdbFolder Is Nothing) Then
                fxframeworkdbFolder = assemblyDir
            End If

            ' Path.Combine returns the setting unchanged when it is an absolute path, so an
            ' absolute FXFrameworkDB ignores the base folder.
            fxframeworkdbFolder = System.IO.Path.Combine(fxframeworkdbFolder, System.Configuration.ConfigurationManager.AppSettings.Get(KEY_FWK_DB))
            managerLoggererProgId = System.Configuration.ConfigurationManager.AppSettings.Get(KEY_LOG_MNGR)
            ' AppSettings.Get returns Nothing for a missing key, which leaves the graphic window
            ' disabled below.
            graphicProgId = System.Configuration.ConfigurationManager.AppSettings.Get(KEY_GRAPH_VWR)

        End If

        ' The framework database also serves the loaders' type defaults (DBConnections).
        JALBERIO.Common.DBConnections.CreateInstance(fxframeworkdbFolder)

        ' ReDim with upper bound 4 gives the five slots indexed by the *_PATH_INDEX constants.
        ReDim maPaths(4)

        'get Paths for TypeBuilder, AppBuilder and Deviceconfig
        If (mode = StartupMode.Standalone) Then
            maPaths(TYPES_PATH_INDEX) = fxframeworkdbFolder & "\Types"
            maPaths(OBJECTS_PATH_INDEX) = fxframeworkdbFolder & "\Objects"
            maPaths(DEVICES_PATH_INDEX) = fxframeworkdbFolder & "\Devices"
            maPaths(OEM_TABLE_TYPES_PATH_INDEX) = fxframeworkdbFolder & "\Types"
            maPaths(MC_TABLE_TYPES_PATH_INDEX) = fxframeworkdbFolder & "\Types"
        Else
            ' A host that passes a startup path gets the Profiles folder for types and separate
            ' Oem and Mc table folders under Devices\Bin. Standalone mode, and plug-in mode with
            ' an empty path, use Types for all three type folders.
            If (startupPath Is Nothing Or (startupPath = "")) Then
                maPaths(TYPES_PATH_INDEX) = fxframeworkdbFolder & "\Types"
                maPaths(OBJECTS_PATH_INDEX) = fxframeworkdbFolder & "\Objects"
                maPaths(DEVICES_PATH_INDEX) = fxframeworkdbFolder & "\Devices"
                maPaths(OEM_TABLE_TYPES_PATH_INDEX) = fxframeworkdbFolder & "\Types"
                maPaths(MC_TABLE_TYPES_PATH_INDEX) = fxframeworkdbFolder & "\Types"
            Else
                maPaths(TYPES_PATH_INDEX) = fxframeworkdbFolder & "\Profiles"
                maPaths(OBJECTS_PATH_INDEX) = fxframeworkdbFolder & "\Objects"
                maPaths(DEVICES_PATH_INDEX) = fxframeworkdbFolder & "\Devices"
                maPaths(OEM_TABLE_TYPES_PATH_INDEX) = fxframeworkdbFolder & "\Devices\Bin\Oem"
                maPaths(MC_TABLE_TYPES_PATH_INDEX) = fxframeworkdbFolder & "\Devices\Bin\Mc"
            End If
        End If

        If graphicProgId = "1" Then
            mbEnableGraphic = True
        Else
            mbEnableGraphic = False
        End If

    End Sub
#End Region

#Region " Public Mehtods "
    ''' <summary>
    ''' Writes text to the label for the given panel. It must run on the UI thread, which
    ''' pUISetStatusBar ensures.
    ''' </summary>
    Private Sub pSetStatusBar(ByVal panel As StatusBarPanels, ByVal Msg As String)
        Select Case panel
            Case StatusBarPanels.Info
                Me.DNetBarMngr.Bars.Item(STATUS_BAR_NAME).Items.Item(LBL_INFO_STATUS).Text = Msg
            Case StatusBarPanels.Time
                Me.DNetBarMngr.Bars.Item(STATUS_BAR_NAME).Items.Item(LBL_SIMULATION_TIME).Text = Msg
            Case StatusBarPanels.Clock
                Me.DNetBarMngr.Bars.Item(STATUS_BAR_NAME).Items.Item(LBL_TIMER).Text = Msg
        End Select
    End Sub

    ''' <summary>
    ''' Marshals to the UI thread when called from another thread; otherwise it writes directly.
    ''' </summary>
    Private Sub pUISetStatusBar(ByVal panel As StatusBarPanels, ByVal Msg As String)
        If Me.InvokeRequired Then
            Me.Invoke(New UIStatusBarUpdater(AddressOf pSetStatusBar), panel, Msg)
        Else
            pSetStatusBar(panel, Msg)
        End If
    End Sub

    ''' <summary>
    ''' Runs when the logger reaches its data limit during a run. The simulation is stopped, the log
    ''' is saved to the configured folder and file, the logger is cleared and the run is restarted.
    ''' Each wait loop spins until the dispatcher reports the expected state.
    ''' </summary>
    Private Sub pSave4Frames()
        If moDispatcher.SimStatus = eDispState.SimRun Then
            moDispatcher.Execute(eCommand.SimStop)

            While moDispatcher.SimStatus <> eDispState.SimStop

            End While

            moLoggerMngr.SaveSession(moLogSavingOpt.DirPath & "\" & moLogSavingOpt.FileName)

            moLoggerMngr.Clear(True)

            moDispatcher.Execute(eCommand.SimRun)
            While moDispatcher.SimStatus <> eDispState.SimRun

            End While
        End If

    End Sub

#End Region

#Region "About Infos"
    ''' <summary>
    ''' Shows the About dialog modally; the field blocks a nested request while the dialog is open.
    ''' </summary>
    Private Sub pShowAboutInfo()
        If m_frmAbout Is Nothing Then
            m_frmAbout = New FrmAbout()
            m_frmAbout.ShowDialog()
            m_frmAbout = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Marks the help request as handled, so it goes no further once the About box has been shown.
    ''' </summary>
    Protected Overrides Sub OnHelpRequested(ByVal hevent As System.Windows.Forms.HelpEventArgs)
        Call pShowAboutInfo()
        hevent.Handled = True

    End Sub

    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
        ' F1 in any control of the window brings the About box (Mono raises HelpRequested only on the focused control).
        If keyData = Keys.F1 Then OnHelpRequested(New HelpEventArgs(MousePosition)) : Return True
        ' All other keys keep their normal processing.
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function
#End Region
#End Region


End Class
