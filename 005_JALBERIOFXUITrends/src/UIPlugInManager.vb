Imports JALBERIO.FX.Trends
Imports JALBERIO.FX.Common
Imports JALBERIO.FX.Events
Imports JALBERIO.FX.Devices
Imports JALBERIO.FX.Profiles
Imports JALBERIO.FX.Compilers
Imports JALBERIO.FX.AddressBooks
Imports JALBERIO.Common.Utilities
Imports JALBERIO.Common.Services
Imports JALBERIO.Common.Types
Imports JALBERIO.Common.Items
Imports JALBERIO.Common.AddressBook
Imports JALBERIO.Common.UoM
Imports JALBERIO.FX.UI.Trends.TrendCellStyle

''' <summary>
''' Bridges frmMain and the trend configuration held by PlugInManager. frmMain calls back through
''' the handlers set in _InitializeDelegate.
''' </summary>
Public Class UIPlugInManager : Inherits PlugInManager

#Region "Declarations"

#Region "Constants"

  '+: <summary>Enumeration Parameter Types
  Private Const ENUM_TYPE_UOM As String = "#"
  ''' <summary>
  ''' DataGridView reports row index -1 for header cells. As Point X, the same value means the
  ''' whole column.
  ''' </summary>
  Private Const COL_HEADER_INDX As Integer = -1
  Private Const TOOL_TIP_TEXT As String = "Right click to modify entire column"

#End Region

#Region "XML Variables"

#Region "Trends Tab"
  ' DataGridView object for the Trends tab
  Dim _dgvTrends As DataGridView
#End Region

#Region "Trend Event"
  ' DataGridView object for the "Buffer Full" State
  Dim _dgvBufferFull As DataGridView
  ' DataGridView object for "Periodic Offload" State
  Dim _dgvPeriodicOffload As DataGridView
  ' DataGridView object for the "Priorities" Table
  Dim _dgvPriorities As DataGridView

  ' ComboBox UI widgets related to the Buffer Full State
  Dim _cmbCircBuffer As ComboBox
  Dim _cmbBFEndMode As ComboBox
  Dim _cmbBFNotMode As ComboBox
  Dim _updBFPercent As NumericUpDown

  ' ComboBox UI widgets related to the Periodic Offload State
  Dim _cmbPOActivation As ComboBox
  Dim _updPOPeriod As NumericUpDown
  Dim _txtPOHdlnString As TextBox
  Dim _cmbPONotMode As ComboBox
#End Region

  ' Button UI widgets related to the Apply Button
  Dim _btnApply As Button

#Region "Cold Defaults"
  'Default UoM values are "Unset"
  Dim _UoM As MeasureSystem
#End Region

#End Region

#End Region

#Region "Public Methods"

#Region "LaunchPlugIn"
  ' SUMMARY:	Shows the Trends UI and saves the trends area when it is closed
  ' REMARKS: 
  Public Sub LaunchPlugIn(ByRef trendStream As String)

    LoadApplication()
    frmMain.EnabledVisualStyles()

    Dim mainForm As New frmMain(Application.Name, DeviceName)

    ' This must run first, because the load and save handlers called from frmMain work on these
    ' fields.
    _RetriveUIControls(mainForm)
    _InitializeDelegate(mainForm)

    ' The grids are written back here only on OK. trendStream is filled on every exit, OK or
    ' not.
    If mainForm.ShowDialog() = DialogResult.OK Then
      _SaveTrends()
      _SaveTrendEvent()
    End If

    SaveTrendsArea()
    trendStream = _outerDoc.OuterXml

    ' Disposed only after the dialog, whose headers take icons from it.
    TrendsPlugInResManager.Dispose()
    mainForm.Dispose()

  End Sub
#End Region

#End Region

#Region "Trends Events"

#Region "Trend Tab Events"

#Region "Custom Methods"

#Region "LoadTrends"

  ' SUMMARY:	Allow to Load the current Trend Config and Trend List into the loaded frmMain GUI
  ' REMARKS: This function is a Delegate for the User Defined LoadTrends function from the
  '+:		   frmMain Class
  Private Sub _LoadTrends()

    ' Initialize dgvTrends event handler
    _SetDgvTrendsEventHandler()

    ' Configure dgvTrends Columns
    _dgvTrends.ColumnCount = System.Enum.GetValues(GetType(eDgvTrendsColumns)).Length
    ' Headers come from eDgvTrendsColumns by column index, so the column count must be set
    ' first.
    _ConfigureTrendsColumns()

    ' Load Configuration
    LoadTrends()
    _UoM = TrendUoM

    'Attach Items to Trends
    AttachItemToTrends()

    ' Proceed to load Trend List
    If (Not Trends Is Nothing) Then

      Dim text As String

      ' Instantiate dgvTrends rows and enter column contents
      Dim dgvTrendsRow As TrendGridRow = Nothing

      ' Iterate through Trends instance and enter row contents
      For Each trendItem As Trend In Trends
        ' Non-numeric items have no unit and show "#".
        If (TypeOf trendItem.TrendedItem.Type Is INumericType) Then
          ' The label follows the unit system currently held in TrendUoM.
          text = DirectCast(trendItem.TrendedItem.Type, INumericType).UnitsOfMeasures.Item(TrendUoM).Unit.Label()
        Else
          text = "#"
        End If
        dgvTrendsRow = New TrendGridRow
        dgvTrendsRow.Build(trendItem, TrendsConfig, text)
        _dgvTrends.Rows.Add(dgvTrendsRow)
      Next

    End If

  End Sub

#End Region

#Region "SaveTrends"
  ' SUMMARY:	Saves the current status of the loaded trend table
  ' REMARKS: This function is a Delegate for the User Defined SaveTrends function from the
  '+:		   frmMain Class
  Private Sub _SaveTrends()

    ' _UoM starts from TrendUoM at load and changes only through _SetTrendsUoMLabel when a unit
    ' system is picked from the menu.
    TrendUoM = _UoM

    For Each row As TrendGridRow In _dgvTrends.Rows

      ' Fixed indices are 3 name, 4 mode, 5 period, 6 start and 7 stop. They must stay aligned
      ' with eDgvTrendsColumns.
      Dim trendName As String = row.Cells(3).Value.ToString
      Dim trendMode As eTrendMode = 0
      If (TypeOf row.Cells(4) Is DataGridViewComboBoxCell) Then
        ' This uses the same index mapping as _SetTrendsMode. Item order must follow eTrendMode,
        ' and text not in the list gives -1.
        trendMode = DirectCast(row.Cells(4), DataGridViewComboBoxCell).Items.IndexOf(row.Cells(4).Value)
      Else
        ' A mode shown as text cannot be edited: the trend keeps its own.
        trendMode = Trends(row.Index).Mode
      End If
      Dim samplePeriod As Integer = 0
      If trendMode = eTrendMode.Periodic_Sample Then
        samplePeriod = row.Cells(5).Value
      Else
        ' Modes other than periodic sample always save a period of 1, whatever the cell shows.
        samplePeriod = 1
      End If
      ' The condition object lives in Tag and the cell text only displays it. A reset cell has
      ' Tag Nothing.
      Dim startCondition As TriggerCondition = CType(row.Cells(6).Tag, TriggerCondition)
      Dim stopCondition As TriggerCondition = CType(row.Cells(7).Tag, TriggerCondition)

      ' row.Index identifies the trend, because rows are added in Trends order and columns are
      ' not sortable.
      SaveTrend(row.Index, trendName, trendMode, samplePeriod, startCondition, stopCondition)

    Next

  End Sub
#End Region

#Region "_SetTrendsUoMLabel"
  ' SUMMARY:	 Sets the trend Trend UoM Label
  ' REMARKS: 
  Private Sub _SetTrendsUoMLabel(ByVal uomSystem As MeasureSystem)
    _UoM = uomSystem
    For Each row As TrendGridRow In _dgvTrends.Rows
      Dim cell As DataGridViewCell = row.Cells(2)
      cell.Value = GetTrendUoMLabel(row.Index, uomSystem)
    Next
  End Sub
#End Region

#Region "_SetTrendsMode"
  ' SUMMARY:	 Sets the trend Mode
  ' REMARKS: 
  Private Sub _SetTrendsMode(ByVal cellPoint As Point, ByVal mode As JALBERIO.Common.Trends.eTrendMode)
    Dim cell As DataGridViewCell
    ' Points here hold a row index in X and a column index in Y, not screen coordinates. X =
    ' COL_HEADER_INDX means the whole column.
    If cellPoint.X = COL_HEADER_INDX Then
      For Each row As TrendGridRow In _dgvTrends.Rows
        cell = row.Cells(4)
        If Not cell.ReadOnly Then
          ' Setting the text raises CellValueChanged for each row, which calls back here with
          ' that cell so the row's SetTrendMode runs. Read-only cells keep their mode.
          cell.Value = EnumStringConverter.EnumToString(Of eTrendMode)(mode)
        End If
      Next
    Else
      cell = _dgvTrends.Rows(cellPoint.X).Cells(cellPoint.Y)
      ' The mode is the position of the shown text in the combo items, so item order must follow
      ' eTrendMode.
      mode = DirectCast(cell, DataGridViewComboBoxCell).Items.IndexOf(cell.Value)
      DirectCast(cell.OwningRow, TrendGridRow).SetTrendMode(mode)
    End If
  End Sub
#End Region

#Region "_SetTrendsSamplePeriod"
  ' SUMMARY:	 Sets the trend Sample Period
  ' REMARKS: 
  Private Sub _SetTrendsSamplePeriod()

    Dim samplePeriod As Integer

    ' Use Column Sample Period
    If TrendsConfig.SharedSamplePeriod Then
      ' A shared period starts from the first row's value, so this needs at least one row.
      samplePeriod = _dgvTrends.Rows(0).Cells(5).Value
    Else
      samplePeriod = TrendsConfig.DefaultSPeriodValue
    End If

    Dim frmSPeriod As New frmSPeriod(samplePeriod, TrendsConfig.MinSPeriodValue, TrendsConfig.MaxSPeriodValue)

    If frmSPeriod.ShowDialog = DialogResult.OK Then
      Dim cell As DataGridViewCell
      For Each row As TrendGridRow In _dgvTrends.Rows
        cell = row.Cells(5)
        ' "---" marks rows without a sample period, and those rows keep it.
        If cell.Value.ToString <> "---" Then
          cell.Value = frmSPeriod.Value
        End If
      Next
    End If

  End Sub
#End Region

#Region "_SetTrendsCondition"
  ' SUMMARY:	 Sets the trend Condition
  ' REMARKS: 
  Private Sub _SetTrendsCondition(ByVal cellPoint As Point)

    Dim cell As DataGridViewCell
    Dim frmCondition As frmCondition = Nothing

    'A column's header was right clicked
    If cellPoint.X = COL_HEADER_INDX Then
      ' The header cell seeds the dialog, and the result goes into every row.
      cell = _dgvTrends.Columns(cellPoint.Y).HeaderCell
      frmCondition = New frmCondition(NetworkProfile, cell)
      If frmCondition.ShowDialog() = DialogResult.OK Then
        For Each row As TrendGridRow In _dgvTrends.Rows
          If Not row.Cells(cellPoint.Y).ReadOnly Then
            row.Cells(cellPoint.Y).Value = frmCondition.Condition.ToString
            row.Cells(cellPoint.Y).Tag = frmCondition.Condition
          End If
        Next
      End If

    Else
      cell = _dgvTrends.Rows(cellPoint.X).Cells(cellPoint.Y)
      If cell.ReadOnly = True Then
        Return
      End If
      frmCondition = New frmCondition(NetworkProfile, cell)

      If frmCondition.ShowDialog = DialogResult.OK Then
        cell.Value = frmCondition.Condition.ToString
        cell.Tag = frmCondition.Condition
      End If
    End If

  End Sub
#End Region

#Region "_ResetTrendsCondition"
  ' SUMMARY:	 Resets the trend Condition
  ' REMARKS: 
  Private Sub _ResetTrendsCondition(ByVal cellPoint As Point)
    Dim cell As DataGridViewCell

    'A column's header was right clicked
    If cellPoint.X = COL_HEADER_INDX Then

      For Each row As TrendGridRow In _dgvTrends.Rows
        If Not row.Cells(cellPoint.Y).ReadOnly Then
          row.Cells(cellPoint.Y).Value = "(none)"
          row.Cells(cellPoint.Y).Tag = Nothing
        End If
      Next

    Else
      cell = _dgvTrends.Rows(cellPoint.X).Cells(cellPoint.Y)
      cell.Value = "(none)"
      cell.Tag = Nothing
    End If
  End Sub
#End Region

#End Region

#Region "Handlers"

#Region "Public"

#Region "_SetDgvTrendsEventHandler"

  Private Sub _SetDgvTrendsEventHandler()

    ' DataGridView's CellValueChanged Handler
    AddHandler _dgvTrends.CellValueChanged, AddressOf _TrendCellValueChanged

    ' DataGridView's CellValidating Handler
    AddHandler _dgvTrends.CellValidating, AddressOf _TrendCellValidating

    AddHandler _dgvTrends.CellMouseClick, AddressOf _TrendCellMouseClick

    ' DataGridView's ColumnHeaderMouseClick Handler
    AddHandler _dgvTrends.ColumnHeaderMouseClick, AddressOf _TrendColumnHeaderMouseClick

    ' DataGridView's Resize Handler
    AddHandler _dgvTrends.Resize, AddressOf _Dgv_Resize

  End Sub

#End Region

#End Region

#Region "Private"

#Region "_ConfigureTrendsColumns"
  ' SUMMARY:	Configures Trend Columns
  ' REMARKS: 
  Private Sub _ConfigureTrendsColumns()
    ' Get available column width
    Dim columnWidth As Integer = _GetColumnWidth(_dgvTrends)

    ' Get Enumeration Values
    Dim eTrendColumns() As eDgvTrendsColumns = CType(System.Enum.GetValues(GetType(eDgvTrendsColumns)), eDgvTrendsColumns())

    ' Configure Columns
    For Each column As DataGridViewColumn In _dgvTrends.Columns
      With column
        ' Set Header Text
        .HeaderText = EnumStringConverter.EnumToString(eTrendColumns(.Index))

        ' Set Header Style
        .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
        .HeaderCell.Style.WrapMode = DataGridViewTriState.True

        ' Set column's width ( fit grid even divisions )
        .MinimumWidth = columnWidth

        ' Set Column's sort mode
        .SortMode = DataGridViewColumnSortMode.NotSortable

        ' Customize Special Columns
        Select Case .Index

          ' Customize Text Columns
          Case Is < eDgvTrendsColumns.UnitofMeausure, eDgvTrendsColumns.UserName
            ' The Case above matches every column before UoM, plus the Name column.
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft

            ' Customize UoM Column
          Case eDgvTrendsColumns.UnitofMeausure
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .HeaderCell.ContextMenuStrip = BuildContextMenu(AddressOf _ToolStripMenuItemClick, eTrendMenuItem.UoMSI, eTrendMenuItem.UoMUS)
            .ToolTipText = TOOL_TIP_TEXT

            ' Customize Trend Mode
          Case eDgvTrendsColumns.TrendMode
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            ' Add context menu to mode column when sample period is per trend (at the moment, this should always be TRUE)
            If TrendsConfig.SharedSamplePeriod = False Then
              .HeaderCell.ContextMenuStrip = BuildContextMenu(AddressOf _ToolStripMenuItemClick, eTrendMenuItem.PSample, eTrendMenuItem.LVChange)
              .ToolTipText = TOOL_TIP_TEXT
            End If

            ' Customize Sample Period Column
          Case eDgvTrendsColumns.SamplePeriod
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .HeaderCell.ContextMenuStrip = BuildContextMenu(AddressOf _ToolStripMenuItemClick, eTrendMenuItem.EditSamplePeriod)
            .ToolTipText = TOOL_TIP_TEXT

            ' Customize Start Condition Column
          Case eDgvTrendsColumns.StartCondition
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            If TrendsConfig.ConditionsSupported Then
              .HeaderCell.ContextMenuStrip = BuildContextMenu(AddressOf _ToolStripMenuItemClick, eTrendMenuItem.SetStartConditions, eTrendMenuItem.ResetStartConditions)
              .ToolTipText = TOOL_TIP_TEXT
            End If

            ' Customize Stop Condition Column
          Case eDgvTrendsColumns.StopCondition
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            If TrendsConfig.ConditionsSupported Then
              .HeaderCell.ContextMenuStrip = BuildContextMenu(AddressOf _ToolStripMenuItemClick, eTrendMenuItem.SetStopConditions, eTrendMenuItem.ResetStopConditions)
              .ToolTipText = TOOL_TIP_TEXT
            End If
        End Select
      End With
    Next
  End Sub
#End Region

#Region "_TrendCellValueChanged"
  ' SUMMARY:	Monitors the value change of a cell and applies any changes to be saved
  ' REMARKS: 
  Private Sub _TrendCellValueChanged(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
    If e.RowIndex = COL_HEADER_INDX Then
      Return
    End If

    Select Case e.ColumnIndex
      Case eDgvTrendsColumns.UserName
        Dim cell As DataGridViewCell = _dgvTrends.Rows(e.RowIndex).Cells(e.ColumnIndex)
        ' An emptied name commits as Nothing, DBNull or an empty string (Mono). The name kept in
        ' Tag by _TrendCellValidating is restored.
        If cell.Value Is Nothing OrElse cell.Value.ToString.Length = 0 Then
          cell.Value = cell.Tag
        End If

      Case eDgvTrendsColumns.TrendMode
        ' set row start and stop trigger conditions type
        _SetTrendsMode(New Point(e.RowIndex, e.ColumnIndex), eTrendMode.Periodic_Sample)
    End Select

    ' Enable Apply Button
    _EnableApplyButton(True)

  End Sub
#End Region

#Region "_TrendCellValidating"
  ' SUMMARY:	Allow to restore previous edited cell value validation fails.
  ' REMARKS: 
  Private Sub _TrendCellValidating(ByVal sender As Object, _
                                   ByVal e As System.Windows.Forms.DataGridViewCellValidatingEventArgs)

    If Not (e.ColumnIndex = eDgvTrendsColumns.UserName) Then
      Return
    End If

    ' Check for non-empty string
    If (e.FormattedValue.ToString.Length > 0) Then
      Return
    End If

    ' Otherwise, keep previous value to restore it
    Dim cell As DataGridViewCell = _dgvTrends.Rows(e.RowIndex).Cells(e.ColumnIndex)
    ' CellValidating runs before the new value is committed, so Value still holds the old name
    ' here. _TrendCellValueChanged puts it back when the edit leaves the cell empty.
    cell.Tag = cell.Value

  End Sub
#End Region

#Region "_TrendCellMouseClick"
  ' SUMMARY:	Right click to define either the START or STOP condition of the Trend Cell in question.
  ' REMARKS: 
  Private Sub _TrendCellMouseClick(ByVal sender As Object, ByVal e As DataGridViewCellMouseEventArgs)

    Dim cell As DataGridViewCell
    Dim contextMenuItems As String = Nothing
    Dim transitChar() As String
    Dim i As Integer

    If e.RowIndex = COL_HEADER_INDX Then
      Return
    End If

    If Not (e.ColumnIndex = eDgvTrendsColumns.StartCondition Or e.ColumnIndex = eDgvTrendsColumns.StopCondition) Then
      Return
    End If

    If e.Button = Windows.Forms.MouseButtons.Left Then
      _SetTrendsCondition(New Point(e.RowIndex, e.ColumnIndex))
    ElseIf e.Button = Windows.Forms.MouseButtons.Right Then
      cell = _dgvTrends.Rows(e.RowIndex).Cells(e.ColumnIndex)
      ' Disable ContextMenu if ReadOnly
      If cell.ReadOnly = True Then
        Return
      End If

      ' The "(none)" text set by _ResetTrendsCondition decides which menu is offered, so both
      ' must use the same string.
      If cell.Value.ToString <> "(none)" Then
        cell.ContextMenuStrip = BuildContextMenu(AddressOf _ToolStripMenuItemClick, eTrendMenuItem.EditCondition, eTrendMenuItem.ResetCondition)
        ' The names joined with ";" must equal the item names BuildContextMenu gives, since they
        ' are looked up with Items(name) below.
        contextMenuItems = eTrendMenuItem.EditCondition.ToString & ";" & eTrendMenuItem.ResetCondition.ToString
      Else
        cell.ContextMenuStrip = BuildContextMenu(AddressOf _ToolStripMenuItemClick, eTrendMenuItem.SetCondition)
        contextMenuItems = eTrendMenuItem.SetCondition.ToString
      End If

      transitChar = Split(contextMenuItems, ";")
      For i = 0 To transitChar.Length - 1
        ' The Point tells _ToolStripMenuItemClick which cell the chosen item applies to.
        cell.ContextMenuStrip.Items(transitChar(i)).Tag = New Point(e.RowIndex, e.ColumnIndex)
      Next
      cell.ContextMenuStrip.Show(Cursor.Position, ToolStripDropDownDirection.BelowRight)
      ' Show returns at once. Detaching the strip stops the grid reopening this menu on later
      ' right clicks, so each click rebuilds it from the current value.
      cell.ContextMenuStrip = Nothing
    End If

  End Sub
#End Region

#Region "_TrendColumnHeaderMouseClick"
  Private Sub _TrendColumnHeaderMouseClick(ByVal sender As Object, ByVal e As DataGridViewCellMouseEventArgs)
    ' Move Focus to Dummy Control located to avoid dgvtrends cell edit when apply button is pressed
    _btnApply.Focus()
  End Sub

#End Region

#End Region

#End Region

#End Region

#Region "Trend Event"

#Region "_SetTrendEventHandler"
  Private Sub _SetTrendEventHandler()
    ' DataGridView's CellMouseUp Handler
    AddHandler _dgvBufferFull.CellMouseUp, AddressOf _EventState_CellMouseUp
    AddHandler _dgvPeriodicOffload.CellMouseUp, AddressOf _EventState_CellMouseUp

    ' DataGridView's CellValueChanged Handler
    AddHandler _dgvBufferFull.CellValueChanged, AddressOf _EventState_CellValueChanged
    AddHandler _dgvPeriodicOffload.CellValueChanged, AddressOf _EventState_CellValueChanged
    AddHandler _dgvPriorities.CellValueChanged, AddressOf _Priority_CellValueChanged

    ' DataGridView's Resize Handler
    AddHandler _dgvBufferFull.Resize, AddressOf _Dgv_Resize
    AddHandler _dgvPeriodicOffload.Resize, AddressOf _Dgv_Resize
    AddHandler _dgvPriorities.Resize, AddressOf _Dgv_Resize

    ' DataGridView's CurrentCellDirtyStateChanged Handler
    AddHandler _dgvBufferFull.CurrentCellDirtyStateChanged, AddressOf _EventState_CurrentCellDirtyStateChanged
    AddHandler _dgvPeriodicOffload.CurrentCellDirtyStateChanged, AddressOf _EventState_CurrentCellDirtyStateChanged
  End Sub
#End Region

#Region "_LoadTrendEvent"
  Private Sub _LoadTrendEvent()

    ' Initialize Trend Event event handler
    _SetTrendEventHandler()

    ' Set UI parameters handlers
    _SetUIParametersHandler()

    ' Load Configuration
    LoadTrendEvent()

    Dim NumOfServices As Integer
    Dim AvailableServices As Integer

    ' Initialize the number of available services and columns
    If (Not Services Is Nothing) Then
      ' Lighting never gets a column, and Periodic Offload also leaves out HVAC. With five
      ' services including both, NumOfServices is 4 and AvailableServices is 3. With no services
      ' both stay 0.
      NumOfServices = Services.Count
      If (Not Services(eServiceType.Lighting) Is Nothing) Then
        NumOfServices -= 1
      End If
      AvailableServices = NumOfServices
      If (Not Services(eServiceType.HVAC) Is Nothing) Then
        AvailableServices -= 1
      End If
    End If

    Dim dgvPrioritiesRow As PrioritiesRow
    Dim dgvEventStateRow As TrendEventStateRow

    Dim stateIndex As Integer
    Dim cell As DataGridViewCell

    ' State position is fixed: index 0 is treated as Buffer Full and 1 as Periodic Offload.
    ' Further states are ignored.
    For stateIndex = 0 To TrendEvent.States.Count - 1
      If stateIndex = 0 Then
        '// Configure Buffer Full State columns 
        _dgvBufferFull.ColumnCount = NumOfServices + 2
        _ConfigureTrendEventColumns(_dgvBufferFull, NumOfServices)

        '// Itemize Buffer Full Configuration 
        ' Create a new row
        dgvEventStateRow = New TrendEventStateRow
        ' Build the row with the TrendEvent State contents
        dgvEventStateRow.Build(CType(TrendEvent.States(stateIndex), TrendEventState), Services, AddressBook)
        ' Add row
        _dgvBufferFull.Rows.Add(dgvEventStateRow)

        ' Load Buffer Full State
        _LoadBufferFullParams()


      ElseIf stateIndex = 1 Then
        '// Configure Periodic Offload State columns
        _dgvPeriodicOffload.ColumnCount = AvailableServices + 1
        _ConfigureTrendEventColumns(_dgvPeriodicOffload, AvailableServices)

        '// Itemize Periodic Offload Configuration 
        ' Create a new row
        dgvEventStateRow = New TrendEventStateRow
        ' Build the row with the TrendEvent State contents
        dgvEventStateRow.Build(CType(TrendEvent.States(stateIndex), TrendEventState), Services, AddressBook)
        ' Add row
        _dgvPeriodicOffload.Rows.Add(dgvEventStateRow)

        ' Load Periodic Offload State
        LoadPeriodicOffloadParams()
      End If
    Next

    ' Check that there is more than one service
    If (NumOfServices > 1) Then
      ' Instantiate Priorities table
      _dgvPriorities.ColumnCount = NumOfServices + 1
      _ConfigureTrendEventColumns(_dgvPriorities, NumOfServices)

      ' Build Priorities Table
      dgvPrioritiesRow = New PrioritiesRow
      dgvPrioritiesRow.BuildRow(TrendEvent.NotificationPriorities, Services)
      _dgvPriorities.Rows.Add(dgvPrioritiesRow)

      ' Disable Priorities Cells of the Window service
      For Each cell In dgvPrioritiesRow.Cells
        ' Tag holds the service type of each priority cell. Window cells are locked and hide
        ' their drop-down.
        If DirectCast(cell.Tag, eServiceType) = eServiceType.Window Then
          cell.ReadOnly = True
          cell.Style.BackColor = Color.LightGray
          CType(cell, DataGridViewComboBoxCell).DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing
        End If
      Next

    End If

  End Sub
#End Region

#Region "_SaveTrendEvent"
  Private Sub _SaveTrendEvent()

    Dim stateNotifications As Notifications

    Dim prioritiesArray() As NotificationPriority = Nothing
    Dim availableServices As Integer
    Dim i As Integer

    ' First, handle "Buffer Full" and "Periodic Offload" states
    Dim eventState As JALBERIO.FX.Events.TrendEventState

    ' Event State configuration
    For Each eventState In TrendEvent.States

      ' First Event State must be "Buffer Full"
      If (eventState.Value = eTrendEventStateID.Buffer_full) Then

        ' Instantiate a Notifications object
        stateNotifications = New Notifications

        ' Load the treatment to be saved
        For i = 2 To _dgvBufferFull.Rows(0).Cells.Count - 1
          If (_dgvBufferFull.Rows(0).Cells(i).Tag Is Nothing) = False Then
            If Not DirectCast(_dgvBufferFull.Rows(0).Cells(i).Tag, NotificationInfo).Notification Is Nothing Then
              stateNotifications.Add(DirectCast(_dgvBufferFull.Rows(0).Cells(i).Tag, NotificationInfo).Notification)
            End If
          End If
        Next

        ' If there is no elements in the notification class then instantiate as nothing
        If (stateNotifications.Count = 0) Then
          stateNotifications = Nothing
        End If

        ' This reverses the mapping in _LoadBufferFullParams. Index 0 gives CBool(-1) = True
        ' (broadcast) and index 1 gives CBool(0) = False.
        SaveTrendEventState(eventState.Value, True, CBool(_cmbBFNotMode.SelectedIndex - 1), stateNotifications)

        SaveTEventStateParams(eventState.Value, BF_PERCENTAGE_KEY, (_updBFPercent.Value).ToString)

        ' SelectedIndex converts to Boolean, so any nonzero index saves end mode "2". That is
        ' the value _LoadBufferFullParams maps back to circular buffer on.
        If (_cmbCircBuffer.SelectedIndex) Then
          SaveTEventStateParams(eventState.Value, BF_END_MODE_KEY, "2")
        Else
          SaveTEventStateParams(eventState.Value, BF_END_MODE_KEY, (_cmbBFEndMode.SelectedIndex()).ToString)
        End If

      ElseIf (eventState.Value = eTrendEventStateID.Periodic_Offload) Then

        ' Instantiate a Notifications object
        stateNotifications = New Notifications

        ' Load the treatment to be saved
        For i = 1 To _dgvPeriodicOffload.Rows(0).Cells.Count - 1
          If (_dgvPeriodicOffload.Rows(0).Cells(i).Tag Is Nothing) = False Then
            If Not DirectCast(_dgvPeriodicOffload.Rows(0).Cells(i).Tag, NotificationInfo).Notification Is Nothing Then
              stateNotifications.Add(DirectCast(_dgvPeriodicOffload.Rows(0).Cells(i).Tag, NotificationInfo).Notification)
            End If
          End If
        Next

        ' If there is no elements in the notification class then instantiate as nothing
        If (stateNotifications.Count = 0) Then
          stateNotifications = Nothing
        End If

        ' Activation index 0 saves False and 1 saves True. Notification mode maps as for Buffer
        ' Full, with index 0 meaning broadcast.
        SaveTrendEventState(eventState.Value, CBool(_cmbPOActivation.SelectedIndex), CBool(_cmbPONotMode.SelectedIndex - 1), stateNotifications)

        SaveTEventStateParams(eventState.Value, PO_PERIOD_KEY, (_updPOPeriod.Value).ToString)
        SaveTEventStateParams(eventState.Value, PO_HEADLINE_STR_KEY, _txtPOHdlnString.Text)

      End If

    Next

    ' Next, handle priorities, if there is more than one device
    If (_dgvPriorities.Rows.Count > 0) Then
      ' ReDim takes the upper bound, so Count - 2 yields Count - 1 elements. With 5 services
      ' that is indices 0 to 3. The loop below writes one element per priority column, at index
      ' i - 1.
      ' One element per priority column of the grid (a device without a Panel service has a column per service).
      availableServices = _dgvPriorities.Rows(0).Cells.Count - 2
      ReDim prioritiesArray(availableServices)

      'Load Priorities
      For i = 1 To _dgvPriorities.Rows(0).Cells.Count - 1
        prioritiesArray(i - 1) = New NotificationPriority
        With prioritiesArray(i - 1)
          ' Lets assume that the priorities go up no higher than 9
          .priority = Val(GetChar(_dgvPriorities.Rows(0).Cells(i).Value.ToString, 1))
          .serviceType = CType(_dgvPriorities.Rows(0).Cells(i).Tag, eServiceType)
        End With

      Next
    End If
    ' Nothing is passed when the priorities grid has no row.
    SavePriorities(prioritiesArray)

  End Sub
#End Region

#Region "_SetTreatment"
  Private Sub _SetTreatment(ByVal cell As DataGridViewCell, ByVal editMode As Boolean)
    Dim exists As Boolean
    Dim index As Integer = DirectCast(cell.OwningRow, TrendEventStateRow).StateIndex
    Dim eventState As JALBERIO.FX.Events.TrendEventState = CType(TrendEvent.States(index), JALBERIO.FX.Events.TrendEventState)
    Dim notifInfo As NotificationInfo = DirectCast(cell.Tag, NotificationInfo)
    Dim eventService As Devices.Services.Service = Services(notifInfo.ServiceType)

    Dim message As String
    If Not notifInfo.Notification Is Nothing Then
      message = notifInfo.Notification.Message()
    Else
      ' Without an existing notification, the service's default message is used for the new one.
      message = eventService.DefaultMessage
    End If

    If editMode Then
      Dim notificationForm As New FrmNotification(eventState.Name, notifInfo.Notification, _
                                                  eventService, AddressBook, NotificationTags)
      If notificationForm.ShowDialog() = DialogResult.OK Then

        Dim newNotification As Notification = notificationForm.Treatment
        notifInfo.Notification = newNotification

        ' Display the name of recipient or group, if more than one recipient has been selected
        If newNotification.DestinationGroup Then
          ' A group destination shows the group name. For a single contact, the cell text
          ' changes only when the service is not Window.
          cell.Value = AddressBook.GetGroup(newNotification.DestinationKey).ToString
        Else
          ' Naming: Window Address Book
          If eventService.Type <> eServiceType.Window Then
            cell.Value = AddressBook.GetGroup("G0").GetContact(newNotification.DestinationKey).ToString
          End If
        End If


      End If
    Else
      If TypeOf cell Is DataGridViewComboBoxCell Then
        ' The combo text is the key into AddBookItems. Text that is not found clears the
        ' notification.
        exists = notifInfo.AddBookItems.ContainsKey(cell.Value.ToString)
        If exists Then
          If TypeOf (notifInfo.AddBookItems.Item(cell.Value.ToString)) Is IGroup Then
            Dim recipient As IGroup = notifInfo.AddBookItems.Item(cell.Value.ToString)
            Dim newNotification As New Notification(eventService.Type, message, recipient.Key, True)
            notifInfo.Notification = newNotification
          Else
            Dim recipient As IContact = notifInfo.AddBookItems.Item(cell.Value.ToString)
            Dim newNotification As New Notification(eventService.Type, message, recipient.Key, False)
            notifInfo.Notification = newNotification
          End If
        Else
          notifInfo.Notification = Nothing
        End If
      ElseIf TypeOf cell Is DataGridViewCheckBoxCell Then
        If CBool(cell.Value) Then
          ' Check box services get no recipient, so the destination key is empty.
          Dim newNotification As New Notification(eventService.Type, message, String.Empty, False)
          notifInfo.Notification = newNotification
        Else
          notifInfo.Notification = Nothing
        End If
      End If
    End If
  End Sub
#End Region

#Region "_ConfigureTrendEventColumns"
  ' SUMMARY:	Configure the TrendEvent columns (BufferFull, PeriodicOffload, and Priorities)
  ' REMARKS: This method is used for BufferFull, PeriodicOffload and Priorities
  Private Sub _ConfigureTrendEventColumns(ByVal dgv As DataGridView, ByVal availableService As Integer)

    ' cellIndex starts at 0 and advances only on service columns.
    Dim higherIndex, cellIndex As Integer

    ' Get the columns with services
    higherIndex = dgv.Columns.Count - availableService

    For Each column As DataGridViewColumn In dgv.Columns
      With column
        .DefaultHeaderCellType = GetType(DataGridViewImageTextColumnHeaderCell)
        ' Mono keeps the existing header cell when DefaultHeaderCellType is set; .NET replaces it.
        If Not TypeOf .HeaderCell Is DataGridViewImageTextColumnHeaderCell Then .HeaderCell = New DataGridViewImageTextColumnHeaderCell()
        .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleLeft
        .HeaderCell.Style.WrapMode = DataGridViewTriState.True
        .MinimumWidth = _GetColumnWidth(dgv)
        .SortMode = DataGridViewColumnSortMode.NotSortable
        ' Columns below higherIndex are the fixed ones. For 4 services Buffer Full has 6
        ' columns, so higherIndex is 2. Past that, cellIndex walks Services in step with the
        ' columns and skips services that have no column, so each header names its own service.
        If (.Index < higherIndex) Then
          Select Case .Index
            ' Service Name
            Case 0
              .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
              If dgv Is _dgvPriorities Then
                .HeaderText = "Service"
              Else
                .HeaderText = EnumStringConverter.EnumToString(Of eDgvEventStateColumns)(eDgvEventStateColumns.UserName)
              End If

              ' Send UI
            Case 1
              .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
              .HeaderText = EnumStringConverter.EnumToString(Of eDgvEventStateColumns)(eDgvEventStateColumns.SendUI)
          End Select
        Else
          ' Periodic Offload does not show the HVAC service
          If Services(cellIndex).Type = eServiceType.HVAC AndAlso dgv Is _dgvPeriodicOffload Then
            cellIndex += 1
          End If
          ' Skip the Lighting service
          If Services(cellIndex).Type = eServiceType.Lighting Then
            cellIndex += 1
          End If
          .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
          .HeaderText = Services(cellIndex).ToString
          DirectCast(.HeaderCell, DataGridViewImageTextColumnHeaderCell).Icon = TrendsPlugInResManager.GetIcon(Services(cellIndex).Type.ToString)
          cellIndex += 1
        End If

      End With
    Next

  End Sub
#End Region

#Region "Handlers"

#Region "_EventState_CellMouseUp"
  ' SUMMARY:	Right click to edit the notification of an event state cell
  ' REMARKS: 
  Private Sub _EventState_CellMouseUp(ByVal sender As Object, ByVal e As DataGridViewCellMouseEventArgs)

    If e.RowIndex = COL_HEADER_INDX Then
      Return
    End If

    If e.Button = Windows.Forms.MouseButtons.Left Then
      Return
    End If

    ' The first two Buffer Full columns hold no service notification.
    If e.ColumnIndex <= 1 AndAlso sender Is _dgvBufferFull Then
      Return
    End If

    Dim cell As DataGridViewCell = DirectCast(sender, DataGridView).Rows(e.RowIndex).Cells(e.ColumnIndex)
    Dim stateRow As TrendEventStateRow = DirectCast(cell.OwningRow, TrendEventStateRow)

    If Not stateRow.AreCellsDisabled Then
      ' Only a ticked check box or a combo box offers the edit menu.
      If (TypeOf cell Is DataGridViewCheckBoxCell AndAlso CBool(cell.Value)) Or TypeOf cell Is DataGridViewComboBoxCell Then
        cell.ContextMenuStrip = BuildContextMenu(AddressOf _ToolStripMenuItemClick, eTrendMenuItem.EditNotification)
        cell.ContextMenuStrip.Show(Cursor.Position)
        ' Tag is set after Show, which does not block, so the cell is in place before an item
        ' can be clicked.
        cell.ContextMenuStrip.Items(eTrendMenuItem.EditNotification.ToString).Tag = cell
      End If
    End If
    cell.ContextMenuStrip = Nothing

  End Sub
#End Region

#Region "_EventState_CellValueChanged"
  Private Sub _EventState_CellValueChanged(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)

    If e.RowIndex = COL_HEADER_INDX Then
      Return
    End If

    Dim cell As DataGridViewCell = DirectCast(sender, DataGridView).Rows(e.RowIndex).Cells(e.ColumnIndex)
    If TypeOf cell Is DataGridViewCheckBoxCell Or TypeOf cell Is DataGridViewComboBoxCell Then
      _SetTreatment(cell, False)
    End If

    ' Enable Apply Button
    _EnableApplyButton(True)

  End Sub
#End Region

#Region "_Priority_CellValueChanged"
  Private Sub _Priority_CellValueChanged(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)

    If e.RowIndex = COL_HEADER_INDX Then
      Return
    End If

    Dim cell As DataGridViewCell = DirectCast(sender, DataGridView).Rows(e.RowIndex).Cells(e.ColumnIndex)
    DirectCast(_dgvPriorities.Rows(e.RowIndex), PrioritiesRow).RemapPriority(cell)

    ' Enable Apply Button
    _EnableApplyButton(True)

  End Sub
#End Region

#Region "_EventState_CurrentCellDirtyStateChanged"
  Private Sub _EventState_CurrentCellDirtyStateChanged(ByVal sender As Object, ByVal e As EventArgs)
    Dim dgv As DataGridView = DirectCast(sender, DataGridView)
    If dgv.IsCurrentCellDirty Then
      ' Committing at once makes check box and combo box changes raise CellValueChanged
      ' immediately instead of when the cell loses focus. Notifications then follow each click.
      dgv.CommitEdit(DataGridViewDataErrorContexts.Commit)
    End If
  End Sub
#End Region

#End Region

#Region "Parameters"

#Region "_LoadBufferFullParams"
  ' SUMMARY:	Loads the Buffer Full State parameters into the UI widgets
  ' REMARKS: 
  Private Sub _LoadBufferFullParams()

    Dim circularBuffer As Boolean
    Dim eventState As JALBERIO.FX.Events.TrendEventState = CType(TrendEvent.States(0), JALBERIO.FX.Events.TrendEventState)

    circularBuffer = TrendsConfig.CircularBufferSupported

    ' Circular Buffer
    _cmbCircBuffer.Items.AddRange(New String() {eActivationMode.Disable.ToString, eActivationMode.Enable.ToString})
    _cmbCircBuffer.Enabled = circularBuffer

    ' End Mode
    Dim param As JALBERIO.Common.Services.IParameter = eventState.EventParameters.GetItemByKey(BF_END_MODE_KEY)
    Dim states As IStates = CType(param.Type, EnumType).States
    Dim i As Integer
    ' The last state of the enumeration is left out of this list. A stored value of 2 is shown
    ' through the circular buffer combo instead.
    For i = 0 To states.Count - 2
      _cmbBFEndMode.Items.Add(Replace(states(i).Name, "_", " "))
    Next

    ' Value 2 means circular buffer, so the circular combo shows Enable and end mode shows index
    ' 1. Any other value is used directly as the end mode index.
    If CInt(param.Value.ToSingle) = 2 Then
      _cmbCircBuffer.SelectedIndex = 1
      _cmbBFEndMode.SelectedIndex = 1
    Else
      _cmbCircBuffer.SelectedIndex = 0
      _cmbBFEndMode.SelectedIndex = CInt(param.Value.ToSingle)
    End If
    _cmbBFEndMode.Enabled = Not circularBuffer Or _cmbCircBuffer.SelectedIndex < 1

    ' Percentage
    param = eventState.EventParameters.GetItemByKey(BF_PERCENTAGE_KEY)
    With _updBFPercent
      .Maximum = CInt(CType(param.Type, NumericType).Max.ToNumeric)
      .Minimum = CInt(CType(param.Type, NumericType).Min.ToNumeric)
      .Value = CInt(param.Value.ToSingle)
    End With
    _updBFPercent.Enabled = Not circularBuffer Or _cmbCircBuffer.SelectedIndex < 1

    ' Notification Mode
    _cmbBFNotMode.Items.AddRange(New String() {eNotificationMode.Broadcast.ToString, eNotificationMode.Prioritized.ToString})
    ' CInt(True) is -1, so a broadcast state maps to index 0 (Broadcast) and a prioritized one
    ' to index 1. _SaveTrendEvent reverses this with CBool(SelectedIndex - 1).
    _cmbBFNotMode.SelectedIndex = CInt(eventState.IsBroadcast) + 1
    ' The service count applies whether or not circular buffers are supported.
    _cmbBFNotMode.Enabled = (Not circularBuffer Or _cmbCircBuffer.SelectedIndex < 1) And NumOfServices > 1

  End Sub
#End Region

#Region "LoadPeriodicOffloadParams"
  ' SUMMARY:	Loads the Periodic Offload State parameters into the UI widgets
  ' REMARKS: 
  Private Sub LoadPeriodicOffloadParams()

    Dim param As JALBERIO.Common.Services.IParameter
    Dim eventState As JALBERIO.FX.Events.TrendEventState = CType(TrendEvent.States(1), JALBERIO.FX.Events.TrendEventState)

    ' Activation
    _cmbPOActivation.Items.AddRange(New String() {eActivationMode.Disable.ToString, eActivationMode.Enable.ToString})
    ' Negating CInt(True) = -1 turns an enabled state into index 1 (Enable) and a disabled one
    ' into index 0.
    _cmbPOActivation.SelectedIndex = -CInt(eventState.IsEnabled)

    ' Offload Period
    param = eventState.EventParameters.GetItemByKey(PO_PERIOD_KEY)
    With _updPOPeriod
      .Maximum = CInt(CType(param.Type, NumericType).Max.ToNumeric)
      .Minimum = CInt(CType(param.Type, NumericType).Min.ToNumeric)
      .Value = CInt(param.Value.ToSingle)
    End With
    _updPOPeriod.Enabled = eventState.IsEnabled

    ' Notification Mode
    _cmbPONotMode.Items.AddRange(New String() {eNotificationMode.Broadcast.ToString, eNotificationMode.Prioritized.ToString})
    ' IsEnabled True gives CInt -1, with all bits set, so the And keeps the mode index:
    ' broadcast 0, prioritized 1. A disabled state gives And 0, so the combo shows index 0.
    _cmbPONotMode.SelectedIndex = (CInt(eventState.IsBroadcast) + 1) And CInt(eventState.IsEnabled)
    _cmbPONotMode.Enabled = eventState.IsEnabled

    ' Headline String
    param = eventState.EventParameters.GetItemByKey(PO_HEADLINE_STR_KEY)
    _txtPOHdlnString.MaxLength = CType(param.Type, TextType).Length
    _txtPOHdlnString.Text = param.Value.ToString
    _txtPOHdlnString.Enabled = eventState.IsEnabled

  End Sub
#End Region

#Region "_SetUIParametersHandler"
  Private Sub _SetUIParametersHandler()
    ' Value Changed Handlers
    AddHandler _cmbBFNotMode.SelectedIndexChanged, AddressOf _ControlValueChanged
    AddHandler _cmbBFEndMode.SelectedIndexChanged, AddressOf _ControlValueChanged
    AddHandler _cmbCircBuffer.SelectedIndexChanged, AddressOf _ControlValueChanged
    AddHandler _updBFPercent.ValueChanged, AddressOf _ControlValueChanged
    AddHandler _cmbPOActivation.SelectedIndexChanged, AddressOf _ControlValueChanged
    AddHandler _cmbPONotMode.SelectedIndexChanged, AddressOf _ControlValueChanged
    AddHandler _updPOPeriod.ValueChanged, AddressOf _ControlValueChanged
    AddHandler _txtPOHdlnString.TextChanged, AddressOf _ControlValueChanged

    ' KeyPress Handlers
    AddHandler _updBFPercent.KeyPress, AddressOf _ControlKeyPress
    AddHandler _updPOPeriod.KeyPress, AddressOf _ControlKeyPress
  End Sub
#End Region

#Region "_ControlValueChanged"
  Private Sub _ControlValueChanged(ByVal sender As Object, ByVal e As EventArgs)

    Dim isSelected As Boolean

    If TypeOf sender Is ComboBox Then
      Dim cmb As ComboBox = DirectCast(sender, ComboBox)
      ' Index 0 means Disable for both combos, so any other index counts as selected.
      isSelected = cmb.SelectedIndex <> 0

      If cmb Is _cmbCircBuffer Then
        _cmbBFEndMode.Enabled = Not isSelected
        _updBFPercent.Enabled = Not isSelected
        _cmbBFNotMode.Enabled = Not isSelected And NumOfServices > 1
        ' Turning the circular buffer on locks the Buffer Full notification cells. Turning
        ' Periodic Offload off locks its cells.
        DirectCast(_dgvBufferFull.Rows(0), TrendEventStateRow).DisableAllCells(isSelected)
      ElseIf cmb Is _cmbPOActivation Then
        _updPOPeriod.Enabled = isSelected
        _txtPOHdlnString.Enabled = isSelected
        _cmbPONotMode.Enabled = isSelected
        DirectCast(_dgvPeriodicOffload.Rows(0), TrendEventStateRow).DisableAllCells(Not isSelected)
      End If
    End If

    ' Enable Apply Button
    _EnableApplyButton(True)

  End Sub
#End Region

#Region "_ControlKeyPress"
  Private Sub _ControlKeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)

    Dim nud As NumericUpDown = DirectCast(sender, NumericUpDown)
    Dim textLength As Integer = nud.Text.Length - DirectCast(nud.Controls(1), TextBox).SelectionLength

    ' Allow digits up to the maximum length, less any selected text that they replace, and backspace
    If Not ((textLength < nud.Maximum.ToString.Length AndAlso Char.IsDigit(e.KeyChar)) OrElse e.KeyChar = ControlChars.Back) Then
      e.Handled = True
    End If

  End Sub
#End Region

#End Region

#End Region

#End Region

#Region "Helpers"

#Region "_InitializeDelegate"
  Private Sub _InitializeDelegate(ByVal mainForm As frmMain)
    With mainForm
      ' frmMain calls these to build and save its tabs.
      .ConfigureUIHndlr = AddressOf _ConfigureUI
      .LoadTrendsHndlr = AddressOf _LoadTrends
      .LoadTrendEventHndlr = AddressOf _LoadTrendEvent
      .SaveTrendsHndlr = AddressOf _SaveTrends
      .SaveTrendEventHndlr = AddressOf _SaveTrendEvent
    End With
  End Sub
#End Region

#Region "_ConfigureUI"
  ' SUMMARY:	Returns which parts of the UI must be shown
  ' REMARKS: 
  Private Function _ConfigureUI() As Boolean()

    ' There is one flag per eUILayout value: 0 Buffer Full, 1 Periodic Offload, 2 priorities.
    Dim uiLayout(UBound(System.Enum.GetValues(GetType(eUILayout)))) As Boolean

    For Each eventState As JALBERIO.FX.Events.TrendEventState In TrendEvent.States
      If eventState.Value = eTrendEventStateID.Buffer_full Then
        uiLayout(0) = True
      ElseIf eventState.Value = eTrendEventStateID.Periodic_Offload Then
        uiLayout(1) = True
      End If
    Next

    ' Priorities are shown only when there is more than one service
    If Not Services Is Nothing AndAlso Services.Count - 1 > 1 Then
      uiLayout(2) = True
    End If

    Return uiLayout

  End Function
#End Region

#Region "_RetriveUIControls"
  Private Sub _RetriveUIControls(ByVal frm As frmMain)
    _dgvTrends = frm.dgvTrends
    _dgvBufferFull = frm.dgvBufferFull
    _dgvPeriodicOffload = frm.dgvPerOffload
    _dgvPriorities = frm.dgvPriorities
    _cmbCircBuffer = frm.cmbCircBuffer
    _cmbBFNotMode = frm.cmbBFNotifMode
    _updBFPercent = frm.updPercentage
    _cmbBFEndMode = frm.cmbEndMode
    _cmbPOActivation = frm.cmbActivation
    _cmbPONotMode = frm.cmbPONotifMode
    _updPOPeriod = frm.updOffloadPeriod
    _txtPOHdlnString = frm.txtHdlnString
    _btnApply = frm.btnApply
  End Sub
#End Region

#Region "_EnableApplyButton"
  Private Sub _EnableApplyButton(ByVal enabled As Boolean)
    _btnApply.Enabled = enabled
  End Sub
#End Region

#Region "_Dgv_Resize"
  Private Sub _Dgv_Resize(ByVal sender As Object, ByVal e As EventArgs)
    Dim dgv As DataGridView = DirectCast(sender, DataGridView)
    ' Integer division leaves the remainder unused, so 805 pixels over 8 columns gives 100 each.
    ' A grid with no columns raises DivideByZeroException.
    Dim columnWidth As Integer = dgv.Width \ dgv.Columns.Count
    For Each column As DataGridViewColumn In dgv.Columns
      column.Width = columnWidth
    Next
  End Sub
#End Region

#Region "_GetColumnWidth"
  Private Function _GetColumnWidth(ByVal dgv As DataGridView) As Integer
    Dim totalWidth As Integer
    Dim dgvWidth As Integer = dgv.Width

    For Each column As DataGridViewColumn In dgv.Columns
      totalWidth += column.Width
    Next

    If totalWidth < dgvWidth Then
      ' Each column gets an even share of the wider of the grid and the current columns. An 800
      ' wide grid with 8 columns totalling 600 gives 100 per column.
      Return dgv.Width \ dgv.Columns.Count
    Else
      Return totalWidth \ dgv.Columns.Count
    End If
  End Function
#End Region

#Region "_ToolStripMenuItemClick"
  Private Sub _ToolStripMenuItemClick(ByVal sender As Object, ByVal e As EventArgs)

    Dim menuItem As ToolStripMenuItem = DirectCast(sender, ToolStripMenuItem)

    ' Items are matched by name, which BuildContextMenu sets from eTrendMenuItem.ToString.
    ' Condition items carry a Point in Tag and EditNotification carries the cell.
    Select Case menuItem.Name
      Case eTrendMenuItem.UoMSI.ToString
        _SetTrendsUoMLabel(MeasureSystem.SI)

      Case eTrendMenuItem.UoMUS.ToString
        _SetTrendsUoMLabel(MeasureSystem.US)

      Case eTrendMenuItem.LVChange.ToString
        _SetTrendsMode(New Point(COL_HEADER_INDX, eDgvTrendsColumns.TrendMode), eTrendMode.On_Change)

      Case eTrendMenuItem.PSample.ToString
        _SetTrendsMode(New Point(COL_HEADER_INDX, eDgvTrendsColumns.TrendMode), eTrendMode.Periodic_Sample)

      Case eTrendMenuItem.EditSamplePeriod.ToString
        _SetTrendsSamplePeriod()

      Case eTrendMenuItem.SetStartConditions.ToString
        _SetTrendsCondition(New Point(COL_HEADER_INDX, eDgvTrendsColumns.StartCondition))

      Case eTrendMenuItem.SetStopConditions.ToString
        _SetTrendsCondition(New Point(COL_HEADER_INDX, eDgvTrendsColumns.StopCondition))

      Case eTrendMenuItem.ResetStartConditions.ToString
        _ResetTrendsCondition(New Point(COL_HEADER_INDX, eDgvTrendsColumns.StartCondition))

      Case eTrendMenuItem.ResetStopConditions.ToString
        _ResetTrendsCondition(New Point(COL_HEADER_INDX, eDgvTrendsColumns.StopCondition))

      Case eTrendMenuItem.EditCondition.ToString, eTrendMenuItem.SetCondition.ToString
        _SetTrendsCondition(CType(menuItem.Tag, Point))

      Case eTrendMenuItem.ResetCondition.ToString
        _ResetTrendsCondition(CType(menuItem.Tag, Point))

      Case eTrendMenuItem.EditNotification.ToString
        _SetTreatment(DirectCast(menuItem.Tag, DataGridViewCell), True)
    End Select

  End Sub
#End Region

#End Region

End Class
