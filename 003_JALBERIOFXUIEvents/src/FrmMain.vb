Imports JALBERIO.Common
Imports JALBERIO.Common.Services
Imports JALBERIO.Common.Events
Imports JALBERIO.Common.Utilities
Imports JALBERIO.FX.Common
Imports JALBERIO.FX.Devices
Imports JALBERIO.FX.Events
Imports JALBERIO.FX.Applications
Imports JALBERIO.FX.AddressBooks
Imports JALBERIO.Common.Items

Public Class FrmMain

#Region "Declarations"

#Region "Costant"



    Private Const PRIORITY_BROAD As String = "Broadcast"
    Private Const PRIORITY_PRIOR As String = "Priorized"

    ''' <summary>
    ''' Event grid column positions. They are valid only when the ACK and Notify Way columns both
    ''' exist.
    ''' </summary>
    Private Const COL_VAR_IDX As Short = 0
    Private Const COL_NAME_IDX As Short = 1
    Private Const COL_SEND_IDX As Short = 2
    Private Const COL_ACK_IDX As Short = 3
    Private Const COL_NOTIFICATION_IDX As Short = 4

    ''' <summary>
    ''' State grid column positions. Service columns follow from index 3.
    ''' </summary>
    Private Const COL_STATE_ENABLE_IDX As Short = 0
    Private Const COL_STATE_NAME_IDX As Short = 1
    Private Const COL_STATE_DIS_IDX As Short = 2

    Private Const COL_PRI_NAME_IDX As Short = 0
    Private Const COL_PRI_VAL_IDX As Short = 1

    Private Const CMENU_ADD As Integer = 0
    Private Const CMENU_REMOVE As Integer = 1

    ''' <summary>
    ''' These names must match Service.Name and the service column headers.
    ''' </summary>
    Private Const SERVICE_SMS As String = "SMS"
    Private Const SERVICE_MAIL As String = "E-Mail"
    Private Const SERVICE_PRINTER As String = "Printer"
    Private Const SERVICE_FAX As String = "Fax"
    Private Const SERVICE_WEB As String = "Web"

    Private Const TYPES_PATH_INDEX As Integer = 0
    Private Const TYPES_FOLDER As String = "Types"


    Private Const KEY_MAIN_DB As String = "FXFrameworkDB"

    Private Const STATE_TAB As String = "States"

    Private Const GROUP As String = "Group"
    Private Const TREAT_MNU As String = "Edit Notification"

    Private Const CMENU_SATE_SELL As String = "Select All"
    Private Const CMENU_SATE_UNSELL As String = "Unselect All"

    Private Const RIGHTCLICK As String = "Right click"

#End Region

    Private m_oPrevCellValue As Object

    Private _oBaseItem As BaseItem
    Private _oldEvent As IEvent

    Private _notify As Notification

#Region "Class Property"

    Private WithEvents _oUIPlugInManager As UIPlugInManager

    Private bCreation As Boolean

#End Region

#End Region

    Public Sub New(ByVal sName As String)
        InitializeComponent()
        Me.Cursor = Cursors.WaitCursor


        ' Assigning the WithEvents field attaches the Handles routines. It must happen before
        ' ShowEvents and LoadStates, which raise AddEventGridRow and AddStateGridRow.
        _oUIPlugInManager = UIPlugInManager.GetIstance

        dgvEvents.Rows.Clear()
        dgvEvents.Columns.Clear()
        ' Columns must exist before ShowEvents adds rows, because the row handler indexes cells by
        ' position.
        _createEventTable()
        _oUIPlugInManager.ShowEvents(dgvEvents)

        dgvStates.Columns.Clear()
        dgvStates.Rows.Clear()
        _createStateTable()

        Me.Icon = My.Resources.EventsImg.EventPi
        Me.Text = Me.Text & sName

        Me.SetStyle(ControlStyles.UserPaint _
            Or ControlStyles.AllPaintingInWmPaint _
            Or ControlStyles.DoubleBuffer, True)

    End Sub

    ''' <summary>
    ''' A value that is not a Notification raises InvalidCastException in CType.
    ''' </summary>
    Public WriteOnly Property notify() As Object
        Set(ByVal value As Object)
            _notify = CType(value, Notification)
        End Set
    End Property

#Region "Form Event"

    Private Sub FrmMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        dgvEvents.Rows.Clear()
        dgvEvents.Columns.Clear()
        dgvStates.Rows.Clear()
        dgvEvents.Columns.Clear()

        _oUIPlugInManager = Nothing


    End Sub

    Private Sub FrmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        System.Windows.Forms.Application.EnableVisualStyles()
        ' Mono creates the form's binding context on the first combo edit and ends that edit with an
        ' empty value: it is created here.
        Me.BindingContext = New BindingContext()

        ' Shows the first event's states at load, which also sets _oldEvent.
        If dgvEvents.Rows.Count > 0 Then
            Dim eventRow As EventRow = CType(dgvEvents.Rows(0), EventRow)
            _showState(eventRow)
        End If

        Me.Cursor = Cursors.Default


    End Sub

#End Region

#Region "Combo Box menu Event"

    Private Sub mnuEditTreatment_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuEditTreatment.Click


        ' The first selected cell is the one dgvStates_MouseDown selected on right-click.
        Dim stateRow As StateRow = CType(dgvStates.Rows(dgvStates.SelectedCells(0).RowIndex), StateRow)
        Dim iColIdx As Short = CType(dgvStates.SelectedCells(0).ColumnIndex, Short)

        Dim state As LogicEventState = stateRow.StateItem
        Dim cellValue As String = CType(stateRow.Cells(iColIdx).Value, String)


        ' The state needs a Treatments collection before a notification is chosen for it.
        If state.Treatments Is Nothing Then
            state.Treatments = New Notifications()
        End If


        ' Non-service columns map to SYSTEM_NOT_DEFINED. Only types ordered above it reach the
        ' notification dialog.
        Dim contactType As eServiceType = CType(_SelectServiceType(dgvStates.Columns(iColIdx).HeaderText), eServiceType)

        If contactType > eServiceType.Unknown AndAlso Not dgvStates.SelectedCells(0).ReadOnly Then
            If _oUIPlugInManager.SelectService(contactType).CanBeUsedByContacts Then
                ' For services used by contacts the result is stored as text to match the combo
                ' items. Other services store the returned value unconverted.
                stateRow.Cells(iColIdx).Value = _oUIPlugInManager.LunchNotification(state, CType(stateRow.Cells(1).Value, String), contactType, cellValue).ToString
                ' An open combo editor is updated too. Otherwise, when the edit ends, it would
                ' commit its old selection over the new value.
                If Not dgvStates.EditingControl Is Nothing Then
                    CType(dgvStates.EditingControl, DataGridViewComboBoxEditingControl).SelectedItem = stateRow.Cells(iColIdx).Value
                End If
            Else
                stateRow.Cells(iColIdx).Value = _oUIPlugInManager.LunchNotification(state, CType(stateRow.Cells(1).Value, String), contactType, CStr(stateRow.Cells(iColIdx).Value))
                If Not dgvStates.EditingControl Is Nothing Then
                    CType(dgvStates.EditingControl, DataGridViewComboBoxEditingControl).SelectedItem = stateRow.Cells(iColIdx).Value
                End If
            End If
        End If

    End Sub

#End Region

#Region "UIPlugInManager Events"

#Region "Grids Row"
    Private Sub _oUIPlugInManager_AddEventGridRow(ByVal eventRow As EventRow) Handles _oUIPlugInManager.AddEventGridRow

        dgvEvents.Rows.Add(eventRow)

        Dim evt As BaseEvent = CType(eventRow.EventItem, BaseEvent)

        ' The point name column is never editable. RoyalBlue matches the highlight used by
        ' _HighlightPointName.
        _EnableCell(dgvEvents.Rows(dgvEvents.Rows.Count - 1).Cells(COL_VAR_IDX), False)
        dgvEvents.Rows(dgvEvents.Rows.Count - 1).Cells(COL_VAR_IDX).Style.SelectionBackColor = Color.RoyalBlue


        ' When CtrlNumService is below 1, Send UI is locked for this row.
        If _oUIPlugInManager.CtrlNumService < 1 Then
            Dim chbx As DataGridViewExtendedCheckBox = CType(dgvEvents.Rows(dgvEvents.Rows.Count - 1).Cells(COL_SEND_IDX), DataGridViewExtendedCheckBox)
            chbx.Enabled = False
            _EnableCell(chbx, False)
        End If

        ' The index constants assume UI ACK at 3, Notify Way at 4 and services from 5. The ACK
        ' column exists only when CanAck is true, which is what this count test detects. Without
        ' it, every later column sits one index lower.
        If dgvEvents.Columns.Count > 3 Then
            Dim chbx As DataGridViewExtendedCheckBox = CType(dgvEvents.Rows(dgvEvents.Rows.Count - 1).Cells(COL_ACK_IDX), DataGridViewExtendedCheckBox)
            ' Ack stays locked when Send UI is unchecked or the event is a system event.
            If dgvEvents.Rows(dgvEvents.Rows.Count - 1).Cells(COL_SEND_IDX).Value = False Or evt.Type = eEventType.System_event Then
                chbx.Enabled = False
                _EnableCell(chbx, False)
            End If

        End If


        ' Broadcast events keep every service column from 5 on locked. With no service columns the
        ' loop body never runs.
        If evt.Broadcast Then

            Dim i As Short

            For i = 5 To CShort(dgvEvents.Columns.Count - 1)
                _EnableCell(dgvEvents.Rows(dgvEvents.Rows.Count - 1).Cells(i), False)
            Next
        Else

            Dim i As Short

            For i = 5 To CShort(dgvEvents.Columns.Count - 1)
                _EnableCell(dgvEvents.Rows(dgvEvents.Rows.Count - 1).Cells(i), True)
            Next

        End If

    End Sub

    Private Sub dgvEvents_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles dgvEvents.CellBeginEdit
        ' Mono raises no CurrentCellDirtyStateChanged for a combo cell: its value before the edit is
        ' kept here for the swap in CellValueChanged.
        m_oPrevCellValue = dgvEvents.Rows(e.RowIndex).Cells(e.ColumnIndex).Value

        If e.ColumnIndex = COL_NOTIFICATION_IDX Then

            ' The Notify Way cell cannot be edited unless CtrlNotifyVal accepts Priorized.
            If Not _oUIPlugInManager.CtrlNotifyVal(PRIORITY_PRIOR) Then
                e.Cancel = True
            End If

        End If

    End Sub

    Public Sub dgvEvents_CurrentCellDirtyStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvEvents.CurrentCellDirtyStateChanged
        ' The cell value is read before CommitEdit, so it is still the value from before the edit.
        ' The duplicate check in CellValueChanged relies on this to swap values back.
        m_oPrevCellValue = dgvEvents.CurrentCell.Value

        If dgvEvents.IsCurrentCellDirty Then
            dgvEvents.CommitEdit(DataGridViewDataErrorContexts.Commit)
        End If

    End Sub

    Private Sub dgvEvents_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvEvents.CellClick


        If e.RowIndex < 0 Then
            Exit Sub
        End If


        Dim eventRow As EventRow = CType(dgvEvents.Rows(e.RowIndex), EventRow)
        _HighlightPointName(e.RowIndex)


        ''''display stato 
        If _oldEvent Is eventRow.EventItem Then
            If e.ColumnIndex > COL_ACK_IDX Then
                bCreation = False
            End If

            If TypeOf dgvEvents.Rows(e.RowIndex).Cells(e.ColumnIndex) Is DataGridViewCheckBoxCell AndAlso _
                Not dgvEvents.Rows(e.RowIndex).Cells(e.ColumnIndex).ReadOnly Then

            End If

            Me.dgvEvents.CommitEdit(DataGridViewDataErrorContexts.Commit)
            Exit Sub
        Else

            Dim stateRow As StateRow
            For Each stateRow In dgvStates.Rows
                If _oldEvent.Type = eEventType.Logic_event Then
                    _SaveState(CType(_oldEvent, UserLogicEvent), stateRow)
                Else
                    _SaveState(CType(_oldEvent, SystemEvent), stateRow)
                End If
            Next

            dgvStates.Rows.Clear()

            _showState(eventRow)

        End If

    End Sub

    ''' <summary>
    ''' Any change enables Apply, including one that is reverted below.
    ''' </summary>
    Private Sub dgvEvents_CellValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvEvents.CellValueChanged

        _enableApplay(True)

        Dim eventRow As New EventRow

        eventRow = CType(dgvEvents.Rows(e.RowIndex), EventRow)

        Dim evt As BaseEvent = CType(eventRow.EventItem, BaseEvent)


        Select Case e.ColumnIndex
            Case COL_NAME_IDX     'nome evento
                ' Writing Value raises CellValueChanged again for the same cell. The nested pass
                ' validates the restored stored name.
                If Not _oUIPlugInManager.CtrlNameVal(CStr(eventRow.Cells(e.ColumnIndex).Value)) Then
                    eventRow.Cells(e.ColumnIndex).Value = eventRow.EventItem.name
                End If

                evt.name = CStr(eventRow.Cells(e.ColumnIndex).Value)

            Case COL_SEND_IDX      'mando UI

             
                Dim chkbx As DataGridViewExtendedCheckBox = CType(eventRow.Cells(COL_ACK_IDX), DataGridViewExtendedCheckBox)

                If eventRow.Cells(COL_SEND_IDX).Value = True Then
                    ' All rows are passed so the limit is checked against every event marked for
                    ' the UI.
                    If Not _oUIPlugInManager.CtrlSendUI(dgvEvents.Rows) Then
                        MessageBox.Show("The number of displayable events has been reached.", "Events", MessageBoxButtons.OK, MessageBoxIcon.Warning)

                        eventRow.Cells(COL_SEND_IDX).Value = False
                        chkbx.Value = False
                        chkbx.Enabled = False
                        _EnableCell(chkbx, False)
                    Else
                        ' Ack is re-enabled only for LOGIC events, matching the rule applied when
                        ' the row was created.
                        If CType(eventRow.EventItem, BaseEvent).Type = eEventType.Logic_event Then
                            chkbx.Enabled = True
                            _EnableCell(chkbx, True)
                        End If
                    End If
                Else 'valore rimosso
                    If chkbx.Value Then
                        chkbx.Value = False
                    End If
                    chkbx.Enabled = False
                    _EnableCell(chkbx, False)
                End If

                ' This is written after any reset above, so the event gets the final cell value.
                evt.SendUI = CBool(eventRow.Cells(COL_SEND_IDX).Value)
            Case COL_ACK_IDX      'ack check

                If Not _oUIPlugInManager.CtrlAck(CType(eventRow.EventItem, BaseEvent)) Then

                    ' Only warn when the user tried to set the flag. The reset to False below
                    ' re-enters this handler with a False value and must stay silent.
                    If eventRow.Cells(COL_ACK_IDX).Value = True Then
                        MessageBox.Show("The events has to be sent to UI.", "Events", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End If

                    eventRow.Cells(COL_ACK_IDX).Value = False

                End If

                evt.AckRequired = CBool(eventRow.Cells(COL_ACK_IDX).Value)
            Case COL_NOTIFICATION_IDX      'cambia bottone priorità

                Dim i As Short

                bCreation = True
                ' Only Priorized unlocks the per-service columns. Any other choice locks them and
                ' clears the stored priorities.
                If eventRow.Cells(COL_NOTIFICATION_IDX).Value = PRIORITY_PRIOR Then

                    For i = 5 To CShort(dgvEvents.Columns.Count - 1)
                        _EnableCell(eventRow.Cells(i), True)
                    Next

                Else

                    For i = 5 To CShort(dgvEvents.Columns.Count - 1)
                        _EnableCell(eventRow.Cells(i), False)
                    Next

                    CType(eventRow.EventItem, BaseEvent).NotificationPriorities = Nothing


                End If

            Case Else      'servizi

                For i As Short = 5 To CShort(dgvEvents.Columns.Count - 1)

                    ' A service priority may appear only once per row. If another column already
                    ' holds the new value, that column receives m_oPrevCellValue, so the two swap.
                    ' For example, SMS holds the first value and E-Mail the second. Setting SMS to
                    ' the second value sets E-Mail to the first.
                    If eventRow.Cells(e.ColumnIndex).Value = eventRow.Cells(i).Value AndAlso e.ColumnIndex <> i Then

                        eventRow.Cells(i).Value = m_oPrevCellValue

                        Exit For

                    End If
                Next


        End Select

        dgvEvents.Refresh()

    End Sub

    Private Sub dgvEvents_ColumnHeaderMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles dgvEvents.ColumnHeaderMouseClick

        Dim eventRow As EventRow
        ' Row 0 stands in for the whole column when deciding whether a menu is offered.
        eventRow = CType(Me.dgvEvents.Rows(0), EventRow)


        If e.Button = MouseButtons.Right Then

            Select Case e.ColumnIndex
                Case COL_VAR_IDX
                Case COL_NAME_IDX
                Case COL_SEND_IDX
                Case COL_ACK_IDX
                Case COL_NOTIFICATION_IDX

                    If _oUIPlugInManager.CtrlNotifyVal(CStr(dgvEvents.Rows(0).Cells(e.ColumnIndex).Value)) Then

                        Dim it1, it2 As ToolStripMenuItem

                        Dim contmenu As ContextMenuStrip

                        it1 = New ToolStripMenuItem(PRIORITY_BROAD, Nothing, New EventHandler(AddressOf MenuClick))
                        ' The Tag carries the column index, so MenuClick writes the choice into
                        ' that column of every row.
                        it1.Tag = e.ColumnIndex
                        it2 = New ToolStripMenuItem(PRIORITY_PRIOR, Nothing, New EventHandler(AddressOf MenuClick))
                        it2.Tag = e.ColumnIndex

                        contmenu = New ContextMenuStrip()
                        contmenu.Items.Add(it1)
                        contmenu.Items.Add(it2)

                        contmenu.Show(Cursor.Position)

                    End If

                Case Else
                    If Not dgvEvents.Rows(0).Cells(e.ColumnIndex).ReadOnly Then
                        ' Offers one menu entry per PrioritiList item. The array's upper bound is
                        ' Length - 1.
                        Dim _type(_oUIPlugInManager.PrioritiList.Length - 1) As ToolStripMenuItem
                        Dim contenu As ContextMenuStrip

                        For i As Integer = 0 To _oUIPlugInManager.PrioritiList.Length - 1
                            _type(i) = New ToolStripMenuItem(_oUIPlugInManager.PrioritiList(i).ToString, Nothing, New EventHandler(AddressOf MenuClick))
                            _type(i).Tag = e.ColumnIndex
                        Next

                        contenu = New ContextMenuStrip()
                        contenu.Items.AddRange(_type)
                        contenu.Show(Cursor.Position)
                    End If
            End Select
        End If

    End Sub

    Private Sub dgvEvents_DataError(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles dgvEvents.DataError
    End Sub

#End Region

#End Region

#Region "Private"

#Region "States Combo"
    Private Sub _oUIPlugInManager_AddStateGridRow(ByVal oStateRow As StateRow) Handles _oUIPlugInManager.AddStateGridRow
        dgvStates.Rows.Add(oStateRow)
        _EnableRows(dgvStates.Rows(dgvStates.Rows.Count - 1), oStateRow.Cells(COL_STATE_ENABLE_IDX).Value)

        Dim myCheck As CheckBoxCell
        Dim servName As String

        Dim oEvRow As EventRow

        Dim row As DataGridViewRow
        Dim _idx As Short
        For Each row In dgvStates.Rows
            _EnableCell(row.Cells(COL_STATE_NAME_IDX), False)
        Next

        ' For system events, the enable box of the state whose Value is 1 is locked. This pairs
        ' with the row-0 rule in dgvStates_CellValueChanged.
        If CType(oStateRow.StateItem, JALBERIO.Common.Types.IState).Value = 1 Then
            ' This needs a selected cell in dgvEvents. The owning row is taken as the current
            ' event.
            oEvRow = CType(dgvEvents.SelectedCells(0).OwningRow, EventRow)
            If oEvRow.EventItem.Type = eEventType.System_event Then
                myCheck = CType(dgvStates.Rows(dgvStates.Rows.Count - 1).Cells(COL_STATE_ENABLE_IDX), CheckBoxCell)
                myCheck.Enabled = False
                _EnableCell(myCheck, False)
            End If
        End If


        ' State columns 0 to 2 are enable, name and display name. Services start at 3.
        For _idx = 3 To CShort(dgvStates.Columns.Count - 1)

            servName = dgvStates.Columns(_idx).HeaderText

            If _oUIPlugInManager.SelectService(_SelectServiceType(servName)).CanBeUsedByContacts Then


                If Not _oUIPlugInManager.CtrlEnableService(_SelectServiceType(servName)) Then
                    _EnableCell(dgvStates.Rows(dgvStates.Rows.Count - 1).Cells(_idx), False)
                End If
            Else
                ' This runs after _EnableRows, so services not used by contacts become editable
                ' regardless of CtrlEnableService.
                dgvStates.Rows(dgvStates.Rows.Count - 1).Cells(_idx).ReadOnly = False
            End If


        Next



        _DisableStateNameableColum()

    End Sub

    Private Sub dgvStates_CellValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvStates.CellValueChanged

        '''''''''''''''''disabilita tutta la riga se l'evento è disabilitato -up
        Dim iCounter As Integer = 0
        Dim servType As Short

        Dim cell As DataGridViewCell = Nothing
        Dim isel As ContactItem = Nothing

        Dim stateRow As StateRow = CType(dgvStates.Rows(e.RowIndex), StateRow)
        cell = CType(stateRow.Cells(e.ColumnIndex), DataGridViewCell)

        Dim oRow As EventRow = CType(dgvEvents.SelectedCells(0).OwningRow, EventRow)

        Select Case e.ColumnIndex
            Case COL_STATE_ENABLE_IDX
                If oRow.EventItem.Type = eEventType.System_event Then
                    ' For system events, the first state row cannot be disabled. The value is
                    ' forced back to True, which re-enters this handler: Mono raises the event on
                    ' every write, so it is written only when it is not True yet.
                    If e.RowIndex = 0 Then
                        dgvStates.CancelEdit()
                        If Not CBool(cell.Value) Then cell.Value = True
                        Exit Sub
                    End If
                Else


                End If

                If cell.Value = False Then
                    ' Unchecking removes the state from the shown event at once. Checking adds
                    ' nothing here: enabled rows are added by _SaveState on row switch, Apply or
                    ' OK.
                    _oUIPlugInManager.RemoveStateToEvent(CType(_oldEvent, ILogicEvent), stateRow.StateItem)
                    _EnableRows(stateRow, False)
                Else
                    _EnableRows(stateRow, True)
                End If

                _DisableStateNameableColum()

            Case COL_STATE_DIS_IDX     'display Name
                If Not _oUIPlugInManager.CtrlNameVal(CStr(cell.Value)) Then
                    cell.Value = stateRow.StateItem.DisplayName
                Else
                    stateRow.StateItem.DisplayName = CStr(cell.Value)
                End If

            Case Else      'servizi

                servType = _SelectServiceType(dgvStates.Columns(e.ColumnIndex).HeaderText)
                If _oUIPlugInManager.SelectService(CType(servType, eServiceType)).CanBeUsedByContacts Then

                    Dim combo As DataGridViewComboBoxCell = CType(cell, DataGridViewComboBoxCell)

                    ' The combo items and the ContactItems in the Tag ComboBox are parallel lists.
                    ' Position i in one matches position i in the other.
                    For iCounter = 0 To combo.Items.Count - 1

                        If cell.Value = combo.Items(iCounter) Then
                            isel = CType(CType(combo.Tag, ComboBox).Items(iCounter), ContactItem)

                            Exit For
                        End If
                    Next

                    ' USER and ADMINISTRATOR contacts both load a notification and differ only in
                    ' the flag passed. NONE removes the service from the state.
                    Select Case isel.Type
                        Case eContactType.Single_contact
                            _oUIPlugInManager.LoadNotification(stateRow.StateItem, CType(servType, eServiceType), isel.Key, True)
                        Case eContactType.Group_contact
                            _oUIPlugInManager.LoadNotification(stateRow.StateItem, CType(servType, eServiceType), isel.Key, False)
                        Case eContactType.no_contact
                            _oUIPlugInManager.RemoveNotification(stateRow.StateItem, CType(servType, eServiceType))
                    End Select
                Else

                    ' Services not used by contacts load a notification without a contact key.
                    _oUIPlugInManager.LoadNotification(stateRow.StateItem, CType(servType, eServiceType), Nothing, False)
                End If

        End Select


        _enableApplay(True)

    End Sub

    Private Sub dgvStates_DataError(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles dgvStates.DataError
    End Sub

#End Region

    Private Sub dgvStates_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles dgvStates.MouseDown
        Dim iColIdx As Short
        If e.Button = MouseButtons.Right Then

            Dim hit As DataGridView.HitTestInfo = dgvStates.HitTest(e.X, e.Y)

            ' A HitTest index of -1 means a header or empty area; nothing is selected there.
            If hit.ColumnIndex = -1 Or hit.RowIndex = -1 Then

                Exit Sub

            End If

            ' Right-click selects the cell under the pointer. The checks below and
            ' mnuEditTreatment_Click then act on that cell, since MultiSelect is off.
            dgvStates.Rows(hit.RowIndex).Cells(hit.ColumnIndex).Selected = True

        End If


        If dgvStates.SelectedCells.Count > 0 Then


            If e.Button = MouseButtons.Right And dgvStates.SelectedCells(0).ColumnIndex > COL_STATE_DIS_IDX AndAlso _
                Not dgvStates.SelectedCells(0).ReadOnly Then

                iColIdx = CType(_SelectServiceType(dgvStates.Columns(dgvStates.SelectedCells(0).ColumnIndex).HeaderText), Short)

                ' Printer always offers the menu. Other services offer it only when
                ' CtrlEnableService accepts them.
                If _oUIPlugInManager.CtrlEnableService(CType(iColIdx, eServiceType)) Or iColIdx = CShort(eServiceType.PRINTER) Then

                    cmnuTreatment.Show(dgvStates, New Point(e.X, e.Y))

                End If
            End If

        End If
    End Sub

    Private Sub dgvStates_ColumnHeaderMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles dgvStates.ColumnHeaderMouseClick

        Select Case e.ColumnIndex

            Case COL_STATE_ENABLE_IDX

            Case Else

        End Select


    End Sub

    Private Sub _SaveState(ByVal oEvent As ILogicEvent, ByVal staterow As StateRow)

        If staterow.Cells(COL_STATE_ENABLE_IDX).Value = True Then
            _oUIPlugInManager.AddStateToEvent(oEvent, staterow.StateItem)
        End If
    End Sub

    ''' <summary>
    ''' Column order here defines the COL_*_IDX constants. Point Name is 0, User Name 1, Send UI 2,
    ''' then optional ACK, Notify Way and services.
    ''' </summary>
    Private Sub _createEventTable()


        dgvEvents.RowsDefaultCellStyle.SelectionBackColor = SystemColors.Window
        dgvEvents.RowsDefaultCellStyle.SelectionForeColor = SystemColors.ControlText

        'nome 
        Dim column As DataGridViewColumn = New DataGridViewTextBoxColumn()
        column.Name = "Name"
        column.HeaderText = "Point Name"
        column.ReadOnly = True
        column.SortMode = DataGridViewColumnSortMode.NotSortable
        dgvEvents.Columns.Add(column)

        '''variabile
        column = New DataGridViewTextBoxColumn()
        column.Name = "EventName"
        column.HeaderText = "User Name"

        column.SortMode = DataGridViewColumnSortMode.NotSortable
        dgvEvents.Columns.Add(column)


        'UI
        column = New DataGridViewCheckBoxColumn()
        column.Name = "SendUI"
        column.HeaderText = "Send UI"
        column.FillWeight = 40
        column.SortMode = DataGridViewColumnSortMode.NotSortable
        dgvEvents.Columns.Add(column)

        'ACK
        If _oUIPlugInManager.CanAck Then
            column = New DataGridViewCheckBoxColumn()
            column.Name = "ACK"
            column.HeaderText = "UI ACK "
            column.FillWeight = 40
            column.SortMode = DataGridViewColumnSortMode.NotSortable
            dgvEvents.Columns.Add(column)
        End If


        Dim iServicesCount As Integer

        If Not _oUIPlugInManager.Services Is Nothing Then

            iServicesCount = _oUIPlugInManager.Services.Count
        End If

        '''' services 

        If Not _oUIPlugInManager.IsSlaveApp AndAlso iServicesCount > 1 Then

            column = New DataGridViewComboBoxColumn()
            column.Name = "Notify"
            column.HeaderText = "Notify Way"
            column.SortMode = DataGridViewColumnSortMode.NotSortable
            column.FillWeight = 70
            column.ToolTipText = RIGHTCLICK
            dgvEvents.Columns.Add(column)

            Dim Service As Devices.Services.Service
            Dim serviceName As String

            ' Services with other names, including Web, get no column in the events grid.
            For Each Service In _oUIPlugInManager.Services
                serviceName = Service.Name

                If serviceName = SERVICE_SMS Then
                    column = New DataGridViewComboBoxColumn()
                    With CType(column, DataGridViewComboBoxColumn)
                        .Name = SERVICE_SMS
                        .HeaderText = SERVICE_SMS
                        .ToolTipText = RIGHTCLICK
                        .FillWeight = 50
                    End With
                    column.SortMode = DataGridViewColumnSortMode.NotSortable
                    dgvEvents.Columns.Add(column)

                ElseIf serviceName = SERVICE_MAIL Then

                    column = New DataGridViewComboBoxColumn()
                    With CType(column, DataGridViewComboBoxColumn)

                        .Name = SERVICE_MAIL
                        .HeaderText = SERVICE_MAIL
                        .ToolTipText = RIGHTCLICK
                        .FillWeight = 50

                    End With
                    column.SortMode = DataGridViewColumnSortMode.NotSortable
                    dgvEvents.Columns.Add(column)

                ElseIf serviceName = SERVICE_PRINTER Then


                    column = New DataGridViewComboBoxColumn()
                    With CType(column, DataGridViewComboBoxColumn)

                        .Name = SERVICE_PRINTER
                        .HeaderText = SERVICE_PRINTER
                        .ToolTipText = RIGHTCLICK
                        .FillWeight = 40

                    End With
                    column.SortMode = DataGridViewColumnSortMode.NotSortable
                    dgvEvents.Columns.Add(column)

                ElseIf serviceName = SERVICE_FAX Then
                    column = New DataGridViewComboBoxColumn()
                    With CType(column, DataGridViewComboBoxColumn)

                        .Name = SERVICE_FAX
                        .HeaderText = SERVICE_FAX
                        .ToolTipText = RIGHTCLICK
                        .FillWeight = 50

                    End With
                    column.SortMode = DataGridViewColumnSortMode.NotSortable
                    dgvEvents.Columns.Add(column)

                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' State columns are enable, state name, display name, then services in the order Services
    ''' returns them. Printer is a checkbox and the others are combos with an icon header.
    ''' </summary>
    Private Sub _createStateTable()


        dgvStates.RowsDefaultCellStyle.SelectionBackColor = SystemColors.Window
        dgvStates.RowsDefaultCellStyle.SelectionForeColor = SystemColors.ControlText

        Dim column As DataGridViewColumn

        column = New DataGridViewCheckBoxColumn()
        column.Name = "Enable "
        column.HeaderText = " "
        column.FillWeight = 30
        column.ToolTipText = RIGHTCLICK
        column.SortMode = DataGridViewColumnSortMode.NotSortable
        dgvStates.Columns.Add(column)

        column = New DataGridViewTextBoxColumn()
        column.Name = "Name"
        column.HeaderText = "State Name"
        column.ReadOnly = True
        column.SortMode = DataGridViewColumnSortMode.NotSortable
        dgvStates.Columns.Add(column)

        column = New DataGridViewTextBoxColumn()
        column.Name = "DisplayName"
        column.HeaderText = "User Name"
        column.SortMode = DataGridViewColumnSortMode.NotSortable
        dgvStates.Columns.Add(column)

        If Not _oUIPlugInManager.IsSlaveApp AndAlso _
                Not _oUIPlugInManager.Services Is Nothing Then

            Dim myCol As DataGridViewComboBoxColumn

            Dim Service As Devices.Services.Service
            Dim serviceName As String

            Dim head As DataGridHeaderColum

            ' Service columns are found again later only by HeaderText through _SelectServiceType.
            ' The header text must therefore equal the SERVICE_* constants exactly.
            For Each Service In _oUIPlugInManager.Services
                serviceName = Service.Name

              
                If serviceName = SERVICE_FAX Then
                    head = New DataGridHeaderColum(My.Resources.EventsImg.Fax.ToBitmap)
                    myCol = New DataGridViewComboBoxColumn
                    With CType(myCol, DataGridViewComboBoxColumn)
                        .Name = SERVICE_FAX
                        .HeaderCell = CType(head, DataGridViewColumnHeaderCell)
                        .HeaderText = SERVICE_FAX
                        .ToolTipText = RIGHTCLICK

                    End With
                    dgvStates.Columns.Add(CType(myCol, DataGridViewColumn))

                ElseIf serviceName = SERVICE_SMS Then
                    head = New DataGridHeaderColum(My.Resources.EventsImg.SMS.ToBitmap)
                    myCol = New DataGridViewComboBoxColumn
                    With CType(myCol, DataGridViewComboBoxColumn)
                        .Name = SERVICE_SMS
                        .HeaderCell = CType(head, DataGridViewColumnHeaderCell)
                        .HeaderText = SERVICE_SMS
                        .ToolTipText = RIGHTCLICK

                    End With
                    dgvStates.Columns.Add(CType(myCol, DataGridViewColumn))

                ElseIf serviceName = SERVICE_MAIL Then
                    head = New DataGridHeaderColum(My.Resources.EventsImg.Email.ToBitmap)
                    myCol = New DataGridViewComboBoxColumn
                    With CType(myCol, DataGridViewComboBoxColumn)

                        .Name = SERVICE_MAIL
                        .HeaderCell = CType(head, DataGridViewColumnHeaderCell)
                        .HeaderText = SERVICE_MAIL
                        .ToolTipText = RIGHTCLICK

                    End With

                    dgvStates.Columns.Add(CType(myCol, DataGridViewColumn))

                ElseIf serviceName = SERVICE_PRINTER Then

                    head = New DataGridHeaderColum(My.Resources.EventsImg.Printer.ToBitmap)
                    ' False makes the printer checkbox two-state.
                    column = New DataGridViewCheckBoxColumn(False)
                    With CType(column, DataGridViewColumn)
                        .Name = SERVICE_PRINTER
                        .HeaderCell = CType(head, DataGridViewColumnHeaderCell)
                        .HeaderText = SERVICE_PRINTER
                        .ToolTipText = RIGHTCLICK
                    End With
                    dgvStates.Columns.Add(column)

                ElseIf serviceName = SERVICE_WEB Then

                End If

            Next


        Else


        End If


    End Sub

    Private Sub MenuClick(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim itemS As ToolStripMenuItem = CType(sender, ToolStripMenuItem)

        ' The grid is hidden during the bulk update so it is not repainted per row. Each
        ' assignment still raises CellValueChanged.
        dgvEvents.Hide()

        Select Case itemS.Text

            Case PRIORITY_BROAD

                Dim eventRow As EventRow
                For Each eventRow In dgvEvents.Rows
                    ' NotifyList(0) corresponds to Broadcast and NotifyList(1) to Priorized.
                    eventRow.Cells.Item(itemS.Tag).Value = _oUIPlugInManager.NotifyList(0)
                Next


            Case PRIORITY_PRIOR

                Dim eventRow As EventRow
                For Each eventRow In dgvEvents.Rows
                    eventRow.Cells.Item(itemS.Tag).Value = _oUIPlugInManager.NotifyList(1)
                Next


            Case Else

                Dim eventRow As EventRow
                For Each eventRow In dgvEvents.Rows
                    eventRow.Cells.Item(itemS.Tag).Value = itemS.Text
                Next


        End Select

        dgvEvents.Show()


    End Sub

    Private Sub mnuStateClick(ByVal sender As Object, ByVal e As System.EventArgs)


        Dim itemS As ToolStripMenuItem = CType(sender, ToolStripMenuItem)

        Select Case itemS.Text

            Case CMENU_SATE_SELL
                Dim statesrow As StateRow
                For Each statesrow In dgvStates.Rows
                    statesrow.Cells.Item(itemS.Tag).Value = True

                Next


            Case CMENU_SATE_UNSELL

                Dim statesrow As StateRow
                For Each statesrow In dgvStates.Rows
                    statesrow.Cells.Item(itemS.Tag).Value = False

                Next

            Case TREAT_MNU

                Dim contacttype As eServiceType = _SelectServiceType(dgvStates.Columns.Item(itemS.Tag).HeaderText)
                Dim selected_not As Object

                If contacttype > 0 AndAlso Not dgvStates.SelectedCells(0).ReadOnly Then

                    If _oUIPlugInManager.SelectService(contacttype).CanBeUsedByContacts Then
                        ' One notification is chosen once and then copied into the same column of
                        ' every state row.
                        selected_not = _oUIPlugInManager.LunchNotification(Nothing, Nothing, contacttype, Nothing).ToString
                    Else
                        selected_not = _oUIPlugInManager.LunchNotification(Nothing, Nothing, contacttype, Nothing)
                    End If

                    Dim statesrow As StateRow
                    For Each statesrow In dgvStates.Rows



                        ' Each state gets a Treatments collection before the value is set, so
                        ' later handlers find one.
                        If statesrow.StateItem.Treatments Is Nothing Then
                            statesrow.StateItem.Treatments = New Notifications()
                        End If

                        statesrow.Cells.Item(itemS.Tag).Value = selected_not


                    Next

                End If
        End Select

    End Sub

#Region "Cell disable"

    ''' <summary>
    ''' Enabling keeps the state name locked and greys services that CtrlEnableService rejects.
    ''' Disabling greys every column except 0, so the row can still be re-enabled.
    ''' </summary>
    Private Sub _EnableRows(ByVal Row As DataGridViewRow, ByVal Val As Boolean)

        Dim _mycell As DataGridViewCell

        If Val Then

            For Each _mycell In Row.Cells
                If _mycell.ColumnIndex = COL_STATE_NAME_IDX Then
                    _EnableCell(_mycell, False)
                ElseIf _mycell.ColumnIndex > COL_STATE_DIS_IDX AndAlso Not _oUIPlugInManager.CtrlEnableService(_SelectServiceType(dgvStates.Columns(_mycell.ColumnIndex).HeaderText)) Then
                    _EnableCell(_mycell, False)
                Else
                    _EnableCell(_mycell, Val)
                End If

            Next
        Else

            For Each _mycell In Row.Cells
                If _mycell.ColumnIndex > 0 Then
                    _EnableCell(_mycell, Val)
                End If
            Next

        End If

    End Sub

    Private Sub _EnableCell(ByVal cell As DataGridViewCell, ByVal val As Boolean)

        If val Then
            cell.ReadOnly = False
            cell.Style.BackColor = SystemColors.Window
            cell.Style.SelectionBackColor = SystemColors.Window
        Else

            cell.ReadOnly = True
            cell.Style.BackColor = Color.LightGray
            cell.Style.SelectionBackColor = Color.LightGray
            cell.Style.SelectionForeColor = SystemColors.ControlText
        End If

        ' Checkbox cells are always left read-only, whatever val is, and Enabled carries the
        ' state. Their values change only through ToggleValue in the click handlers or through
        ' code, never through grid editing.
        If TypeOf cell Is CheckBoxCell Then
            cell.ReadOnly = True
            CType(cell, CheckBoxCell).Enabled = val
        End If


        If TypeOf cell Is DataGridViewComboBoxCell Then

            If val Then
                CType(cell, DataGridViewComboBoxCell).DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton
                
                If cell.DataGridView Is dgvEvents Then
                    CType(cell, DataGridViewComboBoxCell).Style.ForeColor = Color.Black
                    CType(cell, DataGridViewComboBoxCell).Style.SelectionForeColor = Color.Black
                End If

            Else

                CType(cell, DataGridViewComboBoxCell).DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing

                If cell.DataGridView Is dgvEvents Then
                    CType(cell, DataGridViewComboBoxCell).Style.ForeColor = Color.LightGray
                    CType(cell, DataGridViewComboBoxCell).Style.SelectionForeColor = Color.LightGray

                End If

            End If

            If val Then

                If cell.DataGridView Is dgvEvents Then
                    ' CShort of an untagged cell (Nothing) gives 0, so only cells tagged with
                    ' COL_NOTIFICATION_IDX stay locked when enabled.
                    If cell.OwningColumn.Index > COL_NOTIFICATION_IDX AndAlso CShort(cell.Tag) = CShort(COL_NOTIFICATION_IDX) Then
                        CType(cell, DataGridViewComboBoxCell).DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing
                        cell.ReadOnly = True
                        cell.Style.BackColor = Color.LightGray
                        cell.Style.SelectionBackColor = Color.LightGray
                    End If

                End If

            End If


        End If

    End Sub

#End Region

    Private Sub _HighlightPointName(ByVal index As Integer)

        Dim _row As DataGridViewRow

        For Each _row In dgvEvents.Rows
            If _row.Index = index Then
                _row.Cells(COL_VAR_IDX).Style.BackColor = Color.RoyalBlue
            Else
                _row.Cells(COL_VAR_IDX).Style.BackColor = Color.LightGray
            End If
        Next
    End Sub

    ''' <summary>
    ''' This is re-applied after each state row is added and after each enable change.
    ''' </summary>
    Private Sub _DisableStateNameableColum()
        dgvStates.Columns.Item(COL_STATE_NAME_IDX).ReadOnly = True
    End Sub

    ''' <summary>
    ''' Any header text that is not a known service, including non-service columns, maps to
    ''' SYSTEM_NOT_DEFINED.
    ''' </summary>
    Private Function _SelectServiceType(ByVal sService As String) As Short

        Select Case sService
            Case SERVICE_SMS
                Return CShort(eServiceType.SMS)
            Case SERVICE_MAIL
                Return CShort(eServiceType.Email)
            Case SERVICE_PRINTER
                Return CShort(eServiceType.PRINTER)
            Case SERVICE_FAX
                Return CShort(eServiceType.FAX)
            Case Else
                Return CShort(eServiceType.Unknown)

        End Select

    End Function
#End Region

#Region "UserDefined Function"

    ''' <summary>
    ''' With no event rows nothing is saved.
    ''' </summary>
    Private Sub _saveEvents()
        If dgvEvents.Rows.Count > 0 Then
            _oUIPlugInManager.SaveEvents(dgvEvents.Rows)
        End If
    End Sub

    ''' <summary>
    ''' Sets _oldEvent, the event that later saves go into. The grid is hidden while LoadStates
    ''' raises AddStateGridRow for each state.
    ''' </summary>
    Private Sub _showState(ByVal oEventRow As EventRow)
        dgvStates.Hide()
        _oldEvent = oEventRow.EventItem
        _oUIPlugInManager.LoadStates(CType(oEventRow.EventItem, ILogicEvent), oEventRow.LikedItem)
        dgvStates.Show()
    End Sub

#End Region

#Region "Buttons"
    ''' <summary>
    ''' Only the shown event's states are saved here. Other events' states were saved when the
    ''' selection moved away from them.
    ''' </summary>
    Private Sub btApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btApply.Click

        Dim stateRow As StateRow
        For Each stateRow In dgvStates.Rows
            If _oldEvent.Type = eEventType.Logic_event Then
                _SaveState(CType(_oldEvent, UserLogicEvent), stateRow)
            Else
                _SaveState(CType(_oldEvent, SystemEvent), stateRow)
            End If
        Next

        _saveEvents()

        _enableApplay(False)

    End Sub

    Private Sub btCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btCancel.Click

        dgvEvents.Dispose()
        Me.Close()


    End Sub

    Private Sub btOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btOK.Click

        Dim stateRow As StateRow
        For Each stateRow In dgvStates.Rows
            If _oldEvent.Type = eEventType.Logic_event Then
                _SaveState(CType(_oldEvent, UserLogicEvent), stateRow)
            Else
                _SaveState(CType(_oldEvent, SystemEvent), stateRow)
            End If
        Next

        _saveEvents()

        dgvEvents.Dispose()

        Me.Close()

    End Sub

#End Region

    Private Sub _enableApplay(ByVal value As Boolean)
        btApply.Enabled = value
    End Sub

    ''' <summary>
    ''' Edits are committed at once so checkbox and combo changes reach CellValueChanged without
    ''' leaving the cell.
    ''' </summary>
    Private Sub dgvStates_CurrentCellDirtyStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvStates.CurrentCellDirtyStateChanged
        If dgvStates.IsCurrentCellDirty Then
            dgvStates.CommitEdit(DataGridViewDataErrorContexts.Commit)
        End If
    End Sub

    Private Sub dgvStates_CellMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles dgvStates.CellMouseClick

        If e.ColumnIndex = -1 Or e.RowIndex = -1 Then
            Return
        End If


        If e.Button = MouseButtons.Left Then
            Select Case e.ColumnIndex
                Case Is > COL_STATE_ENABLE_IDX


                    Dim oCell As DataGridViewCell = dgvStates.Rows(e.RowIndex).Cells(e.ColumnIndex)
                    ' Printer is a checkbox column. It toggles only while the state row is enabled
                    ' in column 0.
                    If oCell.OwningColumn.HeaderText = SERVICE_PRINTER Then
                        If CBool(oCell.OwningRow.Cells(0).Value) Then
                            CType(oCell, CheckBoxCell).ToggleValue()
                        End If
                    End If


                Case COL_STATE_ENABLE_IDX
                    Dim oCell As CheckBoxCell = CType(dgvStates.Rows(e.RowIndex).Cells(e.ColumnIndex), CheckBoxCell)
                    ' Counts how many states would remain enabled after the toggle: other rows
                    ' that are checked, plus this row if it is currently unchecked. With three
                    ' states and only row 1 checked, clicking row 1 gives 0 and the warning is
                    ' shown. Clicking row 2 gives 2 and the toggle goes ahead. At least one state
                    ' always stays enabled.
                    Const MIN_FALSE As Integer = 0
                    Dim iCount As Integer
                    Dim row As DataGridViewRow
                    For Each row In dgvStates.Rows
                        If row.Index <> oCell.RowIndex Then
                            If row.Cells(0).Value = True Then
                                iCount += 1
                            End If
                        Else
                            If row.Cells(0).Value = False Then
                                iCount += 1
                            End If
                        End If
                    Next

                    If iCount > MIN_FALSE Then
                        oCell.ToggleValue()
                    Else
                        MessageBox.Show("At least one state must to be selected.", "Events", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End If

            End Select
        End If


    End Sub

End Class
