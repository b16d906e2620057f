' Loads a plug-in's application and event definitions from XML, opens the main form, and compiles
' the current events into a hex string for the device. The class is a lazily created singleton
' that also builds the DataGridView cells for event rows and state rows and hands each finished
' row to the form through the AddEventGridRow and AddStateGridRow events. Event rows carry a
' notification-mode combo box and one priority combo box per non-LCD service. State rows carry one
' printer check box or contact combo box per non-LCD service, filled from the address book. Load
' sets the caption suffix that LaunchPlugIn passes to the form, so it must run first for the title
' to be filled in. LunchNotification stores the message that LoadNotification then uses.
Imports JALBERIO.FX.UI.Common
Imports JALBERIO.FX.Types
Imports JALBERIO.FX.Events
Imports JALBERIO.FX.Devices
Imports JALBERIO.FX.Compilers
Imports JALBERIO.FX.AddressBooks


Public Class UIPlugInManager
    Inherits PlugInManager

    ''' <summary>
    ''' Key of the address-book group whose contacts _createContactList lists one by one; every
    ''' other group appears as a single entry.
    ''' </summary>
    Private Const GRUP0 As String = "G0"
    ''' <summary>
    ''' Used as both key and display text of the first entry in every contact list, so a cell can
    ''' always be set to no recipient.
    ''' </summary>
    Private Const NO_CONTACT As String = "NONE"

    Private Const PRI_LOW As String = "4 (Low)"
    Private Const PRI_HIG As String = "1 (High)"
    Private Const PRI_SEC As String = "2"
    Private Const PRI_TER As String = "3"

    ''' <summary>
    ''' Exposes the base-class priority strings that _createEventRowTemplate loads into each service
    ''' combo box.
    ''' </summary>
    Friend ReadOnly Property PrioritiList() As String()
        Get
            Return m_arrPriorityStrings
        End Get
    End Property

    ''' <summary>
    ''' Choices for the notification-mode combo box at column 4 of an event row; CtrlNotifyVal
    ''' restricts the PRI_PRIOR choice.
    ''' </summary>
    Private _sNotify() As String = {PRI_BROAD, PRI_PRIOR}

    Friend ReadOnly Property NotifyList() As String()
        Get
            Return _sNotify
        End Get
    End Property

    ''' <summary>
    ''' Single shared instance; the constructor is private, so GetIstance creates it on first call
    ''' and returns the same object afterwards.
    ''' </summary>
    Private Shared TheIstance As UIPlugInManager
    Public Shared Function GetIstance() As UIPlugInManager
        If TheIstance Is Nothing Then
            TheIstance = New UIPlugInManager
        End If

        Return TheIstance
    End Function



    ''' <summary>
    ''' Message from the last confirmed FrmNotification; LoadNotification reads it, so
    ''' LunchNotification must set it before a treatment is created.
    ''' </summary>
    Private _NotifyMessage As String

    ''' <summary>
    ''' Caption suffix built by Load from the Name and Device nodes; it stays Nothing until Load
    ''' runs.
    ''' </summary>
    Private sPluginName As String

    Private Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' After the base loads the application, the suffix is built from the root's Name and Device
    ''' children, e.g. Name "Boiler" and Device "X1" give " - Boiler (X1)"; if either node is
    ''' absent, SelectSingleNode returns Nothing and the access throws.
    ''' </summary>
    Public Sub Load(ByVal xmlDoc As Xml.XmlDocument)
        Dim xmlRoot As Xml.XmlElement = xmlDoc.DocumentElement
        Me.LoadApplication(xmlRoot)
        sPluginName = " - " & xmlRoot.SelectSingleNode("Name").FirstChild.Value & _
            " (" & xmlRoot.SelectSingleNode("Device").FirstChild.Value & ")"
    End Sub

    Public Sub LoadEvents(ByVal xmlDoc As Xml.XmlDocument)
        Dim xmlRoot As Xml.XmlElement = xmlDoc.DocumentElement
        Me._createEvents(xmlRoot)
    End Sub

    ''' <summary>
    ''' ShowDialog blocks until the form closes; the form is then disposed and a full collection
    ''' plus a wait for finalizers releases what it held before the call returns.
    ''' </summary>
    Public Sub LaunchPlugIn()
        Dim oFrmMain As New FrmMain(sPluginName)
        oFrmMain.ShowDialog()
        oFrmMain.Dispose()
        System.GC.Collect()
        System.GC.WaitForPendingFinalizers()
    End Sub

    ''' <summary>
    ''' Builds the device's service definitions from the devices path, type file, device name and
    ''' firmware version, pairs the application and device point XML in a compile dictionary,
    ''' compiles the current events into an events area and returns its bytes as hex text.
    ''' </summary>
    Public Function Compile(ByVal oAppPointXml As System.Xml.XmlElement, _
                            ByVal oDevPointXml As System.Xml.XmlElement, _
                            ByVal deviceName As String, _
                            ByVal FwVersion As String) As String
        Dim DevicesServices() As CDBArea = Nothing
        Dim builder As New XmlDeviceBuilder(Me._dbConn.DevicesPath)
        Dim TypeBuilder As TypeBuilderEx = TypeBuilderEx.GetInstance(Me._dbConn.SNVTFile)

        Dim compileDictionary As New JALBERIO.Common.Items.CompileDictionary(oAppPointXml, oDevPointXml)
        Dim eventsCompiler As NewEventsCompiler = New JALBERIO.FX.Compilers.DistributedEventsCompiler(compileDictionary, builder.BuildServices(TypeBuilder, deviceName, FwVersion))
        Dim events As EventsArea = eventsCompiler.CompileEventsArea(Me.Events)
        Return JALBERIO.FX.ExportManager.ByteToHex(events.Area)
    End Function

    '-------------------- FrmMain region

    Friend Sub ShowEvents(ByVal eventsGrid As System.Windows.Forms.DataGridView)

        Dim nItem As JALBERIO.Common.Items.IApplicationItem = Nothing
        Dim oEventRow As EventRow

        ' Maps a logic event's key back to the application item that the row displays.
        Dim oRetriver As New JALBERIO.FX.Applications.KeyRetriver(Me.Application)

        If _events IsNot Nothing Then

            CloneEvents(Me._events)

            For Each ev As BaseEvent In _events
                ' Logic events get the item that owns their key, while system events get no item.
                If ev.Type = JALBERIO.Common.Events.eEventType.Logic_event Then
                    Dim logicEv As UserLogicEvent = DirectCast(ev, UserLogicEvent)

                    nItem = oRetriver.GetItemFromPointKey(logicEv.EventKey)
                Else
                    If ev.Type = JALBERIO.Common.Events.eEventType.System_event Then
                        nItem = Nothing
                    End If
                End If
                ' Every row gets its own newly built cell array, so no cell object is shared
                ' between rows.
                oEventRow = New EventRow(ev, nItem, _createEventRowTemplate(ev))

                ' The form adds the row in its handler, so it must subscribe to AddEventGridRow
                ' before ShowEvents is called.
                RaiseEvent AddEventGridRow(oEventRow)
            Next

        End If

    End Sub

    ''' <summary>
    ''' Starts with two text cells and a check box, adds a second check box when acknowledgement is
    ''' possible, and adds the notify and priority combo boxes only for a non-slave application with
    ''' more than one service.
    ''' </summary>
    Private Function _createEventRowTemplate(ByVal oEvent As BaseEvent) As System.Windows.Forms.DataGridViewCell()
        Dim arrCells(2) As System.Windows.Forms.DataGridViewCell
        arrCells(0) = New System.Windows.Forms.DataGridViewTextBoxCell
        arrCells(1) = New System.Windows.Forms.DataGridViewTextBoxCell
        arrCells(2) = New DataGridViewExtendedCheckBox

        Dim nColStartIndex As Integer
        If Me.CanAck Then
            ReDim Preserve arrCells(3)
            arrCells(3) = New DataGridViewExtendedCheckBox
            nColStartIndex = 3
        Else
            nColStartIndex = 2
        End If

        If Services IsNot Nothing Then
            If Not Me.IsSlaveApp AndAlso Services.Count > 1 Then
                ' Holds Services.Count + nColStartIndex + 2 cells; e.g. with CanAck and three
                ' services, indices 0..7: the notify combo at 4 and service combos at 5..7, while
                ' LCD services take no cell, so trailing cells can stay Nothing.
                ReDim Preserve arrCells(Services.Count + nColStartIndex + 1)

                Dim bPriorityDisable As Boolean = False
                Dim bPriorityError As Boolean = False

                ' The presence of any printer service turns on the restriction that reserves the
                ' last priority.
                For Each oSerTyp As JALBERIO.FX.Devices.Services.Service In Me.Services
                    If oSerTyp.Type = JALBERIO.Common.Services.eServiceType.Printer Then
                        bPriorityDisable = True
                        Exit For
                    End If
                Next

                ' With a printer present, a stored printer priority other than m_nMaxNumOfServices
                ' counts as an error, and every service cell then shows its default priority
                ' instead of the stored one.
                If bPriorityDisable Then
                    If Not oEvent.Broadcast And oEvent.NotificationPriorities IsNot Nothing Then
                        For Each iSerProp As JALBERIO.FX.Events.NotificationPriority In oEvent.NotificationPriorities
                            If iSerProp.serviceType = JALBERIO.Common.Services.eServiceType.Printer Then
                                If Not iSerProp.priority = m_nMaxNumOfServices Then
                                    bPriorityError = True
                                    Exit For
                                End If
                            End If
                        Next
                    End If
                End If


                ' Two services stored with the same priority number, e.g. 1 and 1, also count as
                ' an error and lead to the same fallback to defaults.
                Dim oListServiceNumber As New List(Of Short)
                If Not oEvent.Broadcast And oEvent.NotificationPriorities IsNot Nothing Then
                    For Each iSPriority As NotificationPriority In oEvent.NotificationPriorities
                        If oListServiceNumber.Contains(iSPriority.priority) Then
                            bPriorityError = True
                            Exit For
                        Else
                            oListServiceNumber.Add(iSPriority.priority)
                        End If
                    Next
                End If


                ' The notify combo box always sits at index 4, and the service combo boxes follow
                ' from index 5.
                Dim i As Short = 4
                arrCells(i) = New System.Windows.Forms.DataGridViewComboBoxCell
                DirectCast(arrCells(i), System.Windows.Forms.DataGridViewComboBoxCell).Items.AddRange(_sNotify)
                i += 1

                For Each oSer As JALBERIO.FX.Devices.Services.Service In Me.Services
                    If Not oSer.Type = JALBERIO.Common.Services.eServiceType.LCD Then
                        arrCells(i) = New System.Windows.Forms.DataGridViewComboBoxCell
                        If bPriorityDisable Then
                            If oSer.Type = JALBERIO.Common.Services.eServiceType.Printer Then
                                DirectCast(arrCells(i), System.Windows.Forms.DataGridViewComboBoxCell).Items.AddRange(m_arrPriorityStrings)
                            Else
                                ' When a printer is present, non-printer services get every
                                ' priority string except the last, so the last one stays reserved
                                ' for the printer; e.g. four strings leave the first three.
                                Dim arrDisablePriorit(m_arrPriorityStrings.Length - 2) As String
                                Array.Copy(m_arrPriorityStrings, arrDisablePriorit, m_arrPriorityStrings.Length - 1)
                                DirectCast(arrCells(i), System.Windows.Forms.DataGridViewComboBoxCell).Items.AddRange(arrDisablePriorit)
                            End If
                        Else
                            DirectCast(arrCells(i), System.Windows.Forms.DataGridViewComboBoxCell).Items.AddRange(m_arrPriorityStrings)
                        End If


                        ' The stored priority is shown only when there is no error, the event is
                        ' not broadcast and priorities exist; a service with no stored entry keeps
                        ' an empty Value.
                        If Not bPriorityError And Not oEvent.Broadcast And oEvent.NotificationPriorities IsNot Nothing Then
                            For Each oSPriority As NotificationPriority In oEvent.NotificationPriorities
                                If oSPriority.serviceType = oSer.Type Then
                                    DirectCast(arrCells(i), System.Windows.Forms.DataGridViewComboBoxCell).Value = GetPriorityString(oSPriority.priority)
                                    Exit For
                                End If
                            Next
                        Else
                            DirectCast(arrCells(i), System.Windows.Forms.DataGridViewComboBoxCell).Value = GetPriorityString(oSer.DefaultPriority)
                        End If

                        ' The service type, kept as a Short, ties the column back to its service.
                        arrCells(i).Tag = CShort(oSer.Type)
                        i += 1
                    End If
                Next
            End If
        End If

        Return arrCells
    End Function

    ''' <summary>
    ''' Collects the non-LCD service types, picks the candidate states (the system states, or the
    ''' states of the item's enum type), and raises one state row per candidate, reusing the event's
    ''' stored state where the values match.
    ''' </summary>
    Friend Sub LoadStates(ByVal oEvent As JALBERIO.Common.Events.ILogicEvent, ByVal EventItem As JALBERIO.Common.Items.IApplicationItem)

        Dim oListState As List(Of JALBERIO.Common.Events.ILogicEventState) = Nothing
        Dim oStateRow As StateRow = Nothing
        Dim bFound As Boolean

        Dim nNumServices As Integer

        Dim nDPSer As Short = 0
        Dim aSer() As JALBERIO.Common.Services.eServiceType

        If Services IsNot Nothing Then
            ' A missing LCD entry means every service counts; otherwise the LCD is left out,
            ' matching the cells built by _createStateRowTemplate.
            If Services.Item(JALBERIO.Common.Services.eServiceType.LCD) Is Nothing Then
                nNumServices = Services.Count
            Else
                nNumServices = Services.Count - 1
            End If

            ReDim aSer(nNumServices - 1)

            For Each oSer As JALBERIO.FX.Devices.Services.Service In Services
                If Not oSer.Type = JALBERIO.Common.Services.eServiceType.LCD Then
                    aSer(nDPSer) = oSer.Type
                    nDPSer += 1
                End If
            Next
        Else
            ' With no services, nNumServices stays 0 and aSer gets a single element left at its
            ' default value.
            ReDim aSer(nNumServices)
        End If

        Select Case oEvent.Type
            Case JALBERIO.Common.Events.eEventType.System_event
                oListState = DirectCast(Me._systemEventStates, List(Of JALBERIO.Common.Events.ILogicEventState))
            Case JALBERIO.Common.Events.eEventType.Logic_event
                ' A type override, when set, supplies the states instead of the item's own type;
                ' either one must be an enum type for the cast to succeed.
                If DirectCast(EventItem, JALBERIO.Common.Items.Item).TypeOverride Is Nothing Then
                    oListState = DirectCast(Me._createStateList(DirectCast(EventItem.Type, JALBERIO.Common.Types.IEnumType).States), List(Of JALBERIO.Common.Events.ILogicEventState))
                Else
                    oListState = DirectCast(Me._createStateList(DirectCast(DirectCast(EventItem, JALBERIO.Common.Items.Item).TypeOverride, JALBERIO.Common.Types.IEnumType).States), List(Of JALBERIO.Common.Events.ILogicEventState))
                End If

        End Select

        ' A stored state with the same value is reused so its existing settings appear; otherwise
        ' the candidate state fills the row.
        For Each oSysState As LogicEventState In oListState
            bFound = False
            For Each olog As LogicEventState In oEvent.States
                If oSysState.Value = olog.Value Then
                    ' Takes the name from the candidate, e.g. a stored state of value 2 gets the
                    ' type's name for 2, and is marked enabled because it was configured.
                    olog.Name = oSysState.Name
                    olog.IsEnabled = True
                    oStateRow = New StateRow(olog, aSer, _createStateRowTemplate(nNumServices))
                    bFound = True
                    Exit For
                End If
            Next
            If Not bFound Then
                oStateRow = New StateRow(oSysState, aSer, _createStateRowTemplate(nNumServices))
            End If
            ' The trend buffer full system state is never added to the grid.
            If oEvent.Type = JALBERIO.Common.Events.eEventType.System_event AndAlso oStateRow.StateItem.Value = TREND_BUFF_FULL Then
                'Do nothing
            Else
                RaiseEvent AddStateGridRow(oStateRow)

                ' After the handler has added the row, its CheckBoxCell cells are set read-only.
                For Each ocelCont As System.Windows.Forms.DataGridViewCell In oStateRow.Cells
                    If TypeOf ocelCont Is CheckBoxCell Then
                        ocelCont.ReadOnly = True
                    End If
                Next
            End If
        Next

    End Sub

    ''' <summary>
    ''' Each type state becomes a new LogicEventState that uses the state name for both names and
    ''' the value converted with CShort, which throws for a value outside the Short range.
    ''' </summary>
    Private Function _createStateList(ByVal states As JALBERIO.Common.Types.IStates) As List(Of JALBERIO.Common.Events.ILogicEventState)

        Dim list As List(Of JALBERIO.Common.Events.ILogicEventState) = New List(Of JALBERIO.Common.Events.ILogicEventState)()

        Dim oState As JALBERIO.Common.Events.ILogicEventState
        For Each state As JALBERIO.Common.Types.IState In states
            oState = New LogicEventState(state.Name, state.Name, CShort(state.Value))

            list.Add(oState)
        Next

        Return list
    End Function

    ''' <summary>
    ''' Holds a check box and two text cells, then, for a non-slave application, one cell per
    ''' service: a check box for the printer, nothing for an LCD, and a contact combo box for any
    ''' other type. The array ends at index iserv + 2, so iserv must be the non-LCD service count,
    ''' as LoadStates passes it.
    ''' </summary>
    Private Function _createStateRowTemplate(ByVal iserv As Short) As System.Windows.Forms.DataGridViewCell()
        Dim arrCells(2) As System.Windows.Forms.DataGridViewCell
        arrCells(0) = New CheckBoxCell
        arrCells(1) = New System.Windows.Forms.DataGridViewTextBoxCell
        arrCells(2) = New System.Windows.Forms.DataGridViewTextBoxCell

        Dim nCloIndex As Short = 3

        If Not Me.IsSlaveApp Then
            ReDim Preserve arrCells(iserv + nCloIndex - 1)

            If Services IsNot Nothing Then
                For Each oSer As JALBERIO.FX.Devices.Services.Service In Services
                    Select Case oSer.Type
                        Case JALBERIO.Common.Services.eServiceType.Printer
                            arrCells(nCloIndex) = New CheckBoxCell
                            nCloIndex += 1
                        Case JALBERIO.Common.Services.eServiceType.LCD


                        Case Else
                            ' The grid cell lists only the contact texts, while this ComboBox
                            ' holding the ContactItem objects is kept in the cell's Tag so they
                            ' stay reachable from the cell.
                            Dim oCom As New System.Windows.Forms.ComboBox
                            oCom.Items.Clear()
                            oCom.Items.AddRange(_createContactList(oSer.Type))

                            arrCells(nCloIndex) = New System.Windows.Forms.DataGridViewComboBoxCell
                            For Each oitm As ContactItem In oCom.Items
                                DirectCast(arrCells(nCloIndex), System.Windows.Forms.DataGridViewComboBoxCell).Items.Add(oitm.ToString())
                            Next

                            arrCells(nCloIndex).Tag = oCom
                            nCloIndex += 1
                    End Select
                Next
            End If
        End If

        Return arrCells
    End Function

    ''' <summary>
    ''' After the NONE entry, an enabled service adds each contact of group G0 that has a property
    ''' for the service, and a single group entry for any other group with at least one such
    ''' contact.
    ''' </summary>
    Private Function _createContactList(ByVal eService As JALBERIO.Common.Services.eServiceType) As ContactItem()
        Dim oListCombo As New System.ComponentModel.BindingList(Of ContactItem)
        oListCombo.Add(New ContactItem(NO_CONTACT, NO_CONTACT))
        If CtrlEnableService(eService) Then

            For Each group As JALBERIO.Common.AddressBook.IGroup In AddressBook.Groups


                If group.Key = GRUP0 Then
                    For Each c As JALBERIO.Common.AddressBook.IContact In group.Contacts
                        If c.GetProperty(Services.Item(eService).Type) IsNot Nothing Then
                            oListCombo.Add(New ContactItem(c.Key, c.ToString()))
                        End If
                    Next
                Else
                    For Each c As JALBERIO.Common.AddressBook.IContact In group.Contacts
                        If c.GetProperty(Services.Item(eService).Type) IsNot Nothing Then
                            oListCombo.Add(New ContactItem(group.Key, group.ToString()))
                            Exit For
                        End If
                    Next
                End If
            Next
        End If

        ' Copies the BindingList into a plain array for AddRange; it always has at least one entry
        ' because of NONE.
        Dim oListCombo2(oListCombo.Count - 1) As ContactItem
        oListCombo.CopyTo(oListCombo2, 0)
        Return oListCombo2
    End Function

    '-----------------------------------------------------------------------
    Friend Function CtrlNameVal(ByVal value As String) As Boolean
        ' Both Nothing and the empty string fail the check.
        If value Is Nothing Or value = "" Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Only PRI_PRIOR is restricted, requiring at least one service and an address book; all other
    ''' values pass.
    ''' </summary>
    Friend Function CtrlNotifyVal(ByVal value As String) As Boolean
        If value = PRI_PRIOR Then
            If Services.Count < 1 Or AddressBook Is Nothing Then
                Return False
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Counts non-LCD services, returning 0 when Services is Nothing; this matches the service
    ''' columns of a state row.
    ''' </summary>
    Friend Function CtrlNumService() As Short
        Dim oNum As Short

        If Services IsNot Nothing Then

            For Each oSer As JALBERIO.FX.Devices.Services.Service In Services
                If Not oSer.Type = JALBERIO.Common.Services.eServiceType.LCD Then
                    oNum += 1
                End If
            Next

        End If
        Return oNum
    End Function

    ''' <summary>
    ''' Returns False once the rows flagged SendUI reach MaxNumDisplayEvent, e.g. a limit of 5 with
    ''' 5 flagged rows gives False; with no limit it always returns True.
    ''' </summary>
    Friend Function CtrlSendUI(ByVal oRows As System.Windows.Forms.DataGridViewRowCollection) As Boolean
        Dim nNumUI As Short = 0
        Dim oEv As BaseEvent
        Dim oRow As EventRow


        For Each oRow In oRows
            oEv = DirectCast(oRow.EventItem, BaseEvent)
            If oEv.SendUI Then
                nNumUI += 1
            End If
        Next

        If Me.MaxNumDisplayEvent IsNot Nothing Then
            If nNumUI >= Me.MaxNumDisplayEvent Then
                Return False
            End If
        End If

        Return True

    End Function

    ''' <summary>
    ''' Acknowledgement is allowed only for events sent to the UI.
    ''' </summary>
    Friend Function CtrlAck(ByVal oEvent As BaseEvent) As Boolean
        If oEvent.SendUI Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' True when services exist and the chosen service either needs no contacts or is used by some
    ''' address-book group; a contact-based service with no address book gives False.
    ''' </summary>
    Friend Function CtrlEnableService(ByVal eService As JALBERIO.Common.Services.eServiceType) As Boolean
        If Services.Count >= 1 Then
            If Services.Item(eService).CanBeUsedByContacts Then
                If Me.AddressBook Is Nothing Then
                    Return False
                End If
                For Each group As JALBERIO.Common.AddressBook.IGroup In AddressBook.Groups
                    If group.UsesService(eService) Then
                        Return True
                    End If
                Next
            Else : Return True
            End If
        End If
        Return False
    End Function

    Friend Function CtrlNumStateSelcted(ByVal nSelect As Integer) As Boolean
        If nSelect < 1 Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Shows the modal notification form and returns oldValue unchanged on Cancel. Otherwise it
    ''' stores the message and, for contact-based services, looks up the chosen key first among the
    ''' group keys and then among the contacts of the first group, returning the match. If no key
    ''' matches, oldValue is returned.
    ''' </summary>
    Friend Function LunchNotification(ByVal oState As LogicEventState, ByVal name As String, ByVal iServiceType As JALBERIO.Common.Services.eServiceType, ByVal oldValue As String) As Object
        Dim FrmNot As New FrmNotification(iServiceType, name, oState, Me.AddressBook, Me.SelectService(iServiceType).DefaultMessage)
        FrmNot.ShowDialog()

        If Not FrmNot.DialogResult = System.Windows.Forms.DialogResult.Cancel Then
            Me._NotifyMessage = FrmNot.NotifyMessage

            Dim oCont As ContactRow = FrmNot.SelectedContact

            If Me.SelectService(iServiceType).CanBeUsedByContacts Then
                For Each group As JALBERIO.Common.AddressBook.IGroup In Me.AddressBook.Groups
                    If oCont.RetriveContactKey = group.Key Then
                        ' The treatment is replaced only when oldValue equals the chosen contact's
                        ' name; the matched group is returned in either case.
                        If oldValue = oCont.ContactName Then
                            Me.RemoveNotification(oState, iServiceType)
                            Me.LoadNotification(oState, iServiceType, group.Key, True)
                        End If
                        Return group
                    End If
                Next
                For Each c As JALBERIO.Common.AddressBook.IContact In Me.AddressBook.Groups.Item(0).Contacts
                    If oCont.RetriveContactKey = c.Key Then
                        If oldValue = oCont.ContactName Then
                            Me.RemoveNotification(oState, iServiceType)
                            Me.LoadNotification(oState, iServiceType, c.Key, False)
                        End If
                        Return c
                    End If
                Next
            Else
                ' For services without contacts, oldValue holds Boolean text such as "True"; CBool
                ' converts it, and when it is True the notification is rebuilt with no key.
                If oldValue IsNot Nothing AndAlso CBool(oldValue) = True Then
                    Me.RemoveNotification(oState, iServiceType)
                    Me.LoadNotification(oState, iServiceType, Nothing, False)
                End If
                Return True
            End If
        End If
        Return oldValue
    End Function

    ''' <summary>
    ''' Creates the treatment from the selected service, the message stored by LunchNotification,
    ''' the key and the group flag, and attaches it to the state.
    ''' </summary>
    Friend Function LoadNotification(ByRef oState As LogicEventState, ByVal eService As JALBERIO.Common.Services.eServiceType, ByVal Key As String, ByVal isGroup As Boolean) As Notification
        Dim Serv As JALBERIO.FX.Devices.Services.Service = Me.SelectService(eService)
        Dim oNot As Notification = MyBase.CreateTreatment(Serv, Me._NotifyMessage, Key, isGroup)
        Me.AddToTreatments(oState, oNot)
        Return oNot
    End Function

    ''' <summary>
    ''' Raised once per built row; the form's handlers place the rows in their grids.
    ''' </summary>
    Friend Event AddEventGridRow(ByVal eventRow As EventRow)
    Friend Event AddStateGridRow(ByVal stateRow As StateRow)

End Class

Public Enum eContactType
    Single_contact
    Group_contact
    no_contact
End Enum
