' Holds the configuration of one device application for the events editor and carries event edits
' between the XML and a grid. Init must run first, because LoadApplication uses the database paths
' it opens. LoadApplication loads the application, marks it as a slave when no ApplicationProfile
' node exists, reads limits and services from the first device application, and builds _events
' from the Events node. Grid rows then flow back through SaveEvents into _returnEvents, and
' EventStream serializes that collection. Priority labels are built from the count of non-clock
' services.
Imports JALBERIO.Common.Types
Imports JALBERIO.Common.Events
Imports JALBERIO.FX.Events
Imports JALBERIO.FX.Devices
Imports JALBERIO.FX.Applications
Imports JALBERIO.Common.Services
Imports JALBERIO.Common.AddressBook
Imports JALBERIO.Common.Utilities
Imports JALBERIO.FX.Types

Public Class PlugInManager

#Region "Constants"

    Private Const XML_ROOT As String = "Configuration"
    Private Const XML_PROFILE As String = "ApplicationProfile"
    Private Const XML_EVENT As String = "Events"
    Private Const XML_SERVICE As String = "Services_Area"
    Private Const XML_SLAVE_CONF As String = "SlaveConfigurations"
    Private Const XML_OBJECTS As String = "AppObjects"
    Private Const XML_MAX_DISP_EVENT As String = "MaxNumForDisplay"
    Private Const XML_MAX_EVENT As String = "MaxNum"
    Private Const XML_UIACK_EVENT As String = "AckManagement"

    ''' <summary>
    ''' PRI_BROAD is the text that cell 4 of an event row must hold for the event to be treated as
    ''' broadcast. TREND_BUFF_FULL is the state value given to the "Buffer Full" state that
    ''' SaveEvents adds to trend system events.
    ''' </summary>
    Protected Const PRI_BROAD As String = "Broadcast"
    Protected Const PRI_PRIOR As String = "Priorized"
    Protected Const TREND_BUFF_FULL As Integer = 17

#End Region

#Region "Properties"

    ''' <summary>
    ''' Count of supported services other than Clock. It sets the lowest priority number and the
    ''' size of each event's notification priority array.
    ''' </summary>
    Protected m_nMaxNumOfServices As Integer
    Protected m_arrPriorityStrings() As String

#End Region

#Region "Data Members"

    Protected _dbConn As JALBERIO.Common.DBConnections

    Private _oApplication As Applications.Application

    'collection that content the events loaded from FPDt, objects, slaveConfigurationXML
    Protected _returnEvents As New EventsCollection
    'collection that content the events loaded from application xml (factory configuration) and used to fill datagrid
    Protected _events As EventsCollection
    Private _addressBook As IAddressBook
    Private _services As Devices.Services.Services
    Private _eventSettings As Xml.XmlNode
    Private _bSysEventSupported As Boolean
    Private _iMaxNumEvent As Integer = 0
    Private _iMaxDisplayEvent As Integer = 0
    Private _bUIAck As Boolean

    Protected _systemEventStates As List(Of ILogicEventState)

    ''' <summary>
    ''' Builds event collections from XML and writes them back; both _createEvents and EventStream
    ''' go through it.
    ''' </summary>
    Private _eventMng As EventManager = New ApxEventMngrAttrBase
    Protected oTypeBuilder As TypeBuilderEx
    Protected _isSlave As Boolean

#End Region

#Region "Properties"

    ''' <summary>
    ''' Returns Nothing until _events has been built, but the XML it returns is made from
    ''' _returnEvents, so it reflects what SaveEvents or CloneEvents last stored.
    ''' </summary>
    Public ReadOnly Property EventStream() As String
        Get

            Dim xmlDocEvent As New Xml.XmlDocument
            Dim strReturn As String = Nothing

            If Not _events Is Nothing Then
                strReturn = _eventMng.SaveEventsArea(xmlDocEvent, _returnEvents).OuterXml
                Return strReturn
            Else
                Return Nothing
            End If

        End Get
    End Property

#End Region

#Region "Public Default Constructor"

    Public Sub New()
        MyBase.New()
    End Sub

#End Region

#Region "Protected Properties"

    Protected ReadOnly Property Application() As Applications.Application
        Get
            Return _oApplication
        End Get
    End Property

    Protected ReadOnly Property AddressBook() As IAddressBook
        Get
            Return _addressBook
        End Get
    End Property

#End Region

#Region "Friend Properties"

    Friend Overloads ReadOnly Property Services() As Devices.Services.Services
        Get
            Return _services
        End Get
    End Property

#End Region

#Region "Protected Properties"

    Protected Overloads ReadOnly Property MaxNumEvents() As Short
        Get
            Return Me._iMaxNumEvent
        End Get
    End Property

#End Region

#Region "Friend Properties"

    Friend Overloads ReadOnly Property MaxNumDisplayEvent() As Object
        Get
            Return Me._iMaxDisplayEvent
        End Get
    End Property

    Friend Overloads ReadOnly Property CanAck() As Object
        Get
            Return Me._bUIAck
        End Get
    End Property

#End Region

#Region "Protected Properties"

    Protected ReadOnly Property Events() As EventsCollection
        Get
            Return _events
        End Get
    End Property

    Friend ReadOnly Property IsSlaveApp() As Boolean
        Get
            Return Me._isSlave
        End Get
    End Property

#End Region

#Region "Public Functions"

    ''' <summary>
    ''' Opens the database connections and gets the shared type builder for the SNVT file that the
    ''' connection names. LoadApplication depends on _dbConn, so Init must come first.
    ''' </summary>
    Public Sub Init(ByVal dbPath As String)
        _dbConn = New JALBERIO.Common.DBConnections(dbPath, True)

        oTypeBuilder = TypeBuilderEx.GetInstance(_dbConn.SNVTFile)
    End Sub

#End Region

#Region "Protected Functions"

    Protected Sub LoadApplication(ByVal xmlRoot As Xml.XmlElement)
        Dim oManager As New ApplicationManager(Me._dbConn.ProfilesPath, _
                                        Me._dbConn.MCTablePath, Me._dbConn.OEMTablePath, _
                                        Me._dbConn.DevicesPath, _
                                        Me._dbConn.ObjectsPath)
        Me._oApplication = oManager.LoadInteropApplication(xmlRoot)
        ' An application without an ApplicationProfile node is treated as a slave configuration.
        If xmlRoot.SelectSingleNode(XML_PROFILE) Is Nothing Then
            Me._isSlave = True
        Else
            Me._isSlave = False
        End If
        ' Settings are read before events are built, so the service count and limits are ready
        ' once _events exists.
        Me._readConfigurationSettings(Me._oApplication)
        Me._createEvents(xmlRoot)
    End Sub

    Protected Sub _createEvents(ByVal el As Xml.XmlElement)
        ' This local has the same name as the field and hides it, so only _events is set here.
        ' When the Events node is missing, _events becomes Nothing.
        Dim _returnEvents As EventsCollection = Nothing
        Dim xmlEvents As Xml.XmlElement
        xmlEvents = el.SelectSingleNode(XML_EVENT)
        If Not (xmlEvents Is Nothing) Then
            _returnEvents = _eventMng.Build(xmlEvents)
        End If
        Me._events = _returnEvents
    End Sub

    ''' <summary>
    ''' Replaces the contents of _returnEvents with a clone of each source event, so later edits to
    ''' the source do not reach the saved collection.
    ''' </summary>
    Protected Sub CloneEvents(ByVal sourceEvents As EventsCollection)
        Me._returnEvents.Clear()
        For Each e As BaseEvent In sourceEvents
            Me._returnEvents.Add(e.Clone)
        Next
    End Sub

    ' this method save the "temporary" loaded events into collection for future conversion
    Friend Sub SaveEvents(ByVal oRows As DataGridViewRowCollection)

        Dim oEvent As ILogicEvent
        Dim nIdx As Integer
        Dim arrNotificationPriorities() As NotificationPriority

        ' _returnEvents is cleared and refilled when events were loaded. Otherwise a new
        ' collection is created.
        If Not _events Is Nothing Then
            Me._returnEvents.Clear()
        Else
            Me._returnEvents = New EventsCollection
        End If
        For Each oRow As EventRow In oRows

            oEvent = oRow.EventItem

            ' Rows with at least five cells carry a priority mode in cell 4. Rows with fewer cells
            ' are always saved as broadcast.
            If oRow.Cells.Count > 4 Then

                If oRow.Cells(4).Value = PRI_BROAD Then
                    oEvent.Broadcast = True
                Else
                    oEvent.Broadcast = False
                    ' Insert the treatments in the event.
                    CType(oEvent, BaseEvent).NotificationPriorities = Nothing
                    ' One slot for each non-clock service. Cells from index 5 onward fill the
                    ' slots in order, each giving its Tag as the service type and its text as the
                    ' priority.
                    ReDim arrNotificationPriorities(m_nMaxNumOfServices - 1)

                    ' Obtain the Notification changes through
                    ' the grid.
                    nIdx = 0
                    Dim nCellCount As Integer = oRow.Cells.Count - 1
                    For nCelIdx As Integer = 5 To nCellCount
                        arrNotificationPriorities(nIdx) = New NotificationPriority
                        arrNotificationPriorities(nIdx).serviceType = oRow.Cells(nCelIdx).Tag
                        ' For example, a cell showing "2" or "1 High" yields priority 2 or 1.
                        arrNotificationPriorities(nIdx).priority = _PriorityValue(oRow.Cells(nCelIdx).Value)

                        nIdx += 1
                    Next

                    CType(oEvent, BaseEvent).NotificationPriorities = arrNotificationPriorities
                End If
            Else
                ' Broadcast
                oEvent.Broadcast = True
            End If


            Dim bIsFull As Boolean = False
            ' Each trend system event leaves with a state of value 17. The "Buffer Full" state is
            ' added only when no existing state has that value.
            If oEvent.Type = eEventType.Trend_system_event Then

                For Each oState As State In oEvent.States
                    If oState.Value = TREND_BUFF_FULL Then
                        bIsFull = True
                        Exit For
                    End If
                Next

                If Not bIsFull Then
                    Dim lState As ILogicEventState = New LogicEventState("Buffer Full", "Trend Buffer Full", TREND_BUFF_FULL)
                    CType(oEvent, ILogicEventStatesManipulator).AddState(lState)
                End If

            End If


            Me._returnEvents.Add(oEvent)

        Next

    End Sub

    Friend Sub AddStateToEvent(ByRef oEvent As ILogicEvent, ByVal oState As ILogicEventState)

        ' A state that Contains matches is removed before the given one is added, so the passed
        ' instance replaces it rather than being stored twice.
        If oEvent.States.Contains(oState) Then
            CType(oEvent, ILogicEventStatesManipulator).RemoveState(oState)
        End If
        CType(oEvent, ILogicEventStatesManipulator).AddState(oState)

    End Sub

    Public Sub RemoveStateToEvent(ByVal oEvent As ILogicEvent, ByVal oState As ILogicEventState)
        If oEvent.States.Contains(oState) Then CType(oEvent, ILogicEventStatesManipulator).RemoveState(oState)
    End Sub
    ''' <summary>
    ''' A Nothing message falls back to the service's default message.
    ''' </summary>
    Protected Overridable Function CreateTreatment(ByVal oService As Devices.Services.Service, ByVal sMessage As String, ByVal Key As String, ByVal isGroup As Boolean) As Notification
        If sMessage Is Nothing Then
            Return New Notification(oService.Type, oService.DefaultMessage, Key, isGroup)
        Else
            Return New Notification(oService.Type, sMessage, Key, isGroup)
        End If
    End Function

    ''' <summary>
    ''' Does nothing when the state has no treatments or none for this service. Otherwise it removes
    ''' the notification stored for that service.
    ''' </summary>
    Friend Sub RemoveNotification(ByVal oState As LogicEventState, ByVal eService As eServiceType)
        Dim bAddTreatment As New Boolean
        If Not oState.Treatments Is Nothing Then
            If oState.Treatments.Item(eService) Is Nothing Then
                bAddTreatment = False
            Else
                bAddTreatment = True
            End If
        End If
        If bAddTreatment = True Then
            Dim oTreat As Notification = oState.Treatments.Item(eService)
            oState.Treatments.Remove(oTreat)

        End If
    End Sub

    ''' <summary>
    ''' Creates the treatment collection on first use. Otherwise it removes the first notification
    ''' with the same service type before adding, so the new one replaces it.
    ''' </summary>
    Protected Sub AddToTreatments(ByVal oState As LogicEventState, ByVal oTreat As Notification)
        If oState.Treatments Is Nothing Then
            oState.Treatments = New Notifications
            oState.Treatments.Add(oTreat)
        Else
            For Each oTreatment As Notification In oState.Treatments
                If oTreatment.ServiceType = oTreat.ServiceType Then
                    oState.Treatments.Remove(oTreatment)
                    Exit For
                End If
            Next
            oState.Treatments.Add(oTreat)
        End If
    End Sub

#End Region

#Region "Private functions"

    ''' <summary>
    ''' Only the first character is read and converted, so "3 Low" gives 3. An empty or non-digit
    ''' start makes the conversion fail.
    ''' </summary>
    Private Function _PriorityValue(ByVal priority As String) As UShort
        Dim strPriority As String = priority.Substring(0, 1)
        Return CUShort(strPriority)
    End Function

    Friend Function SelectService(ByVal eType As eServiceType) As Devices.Services.Service
        Return Me._services.Item(eType)
    End Function


    ''' <summary>
    ''' Values above the service count are clamped to it. 1 gets " High" and the service count gets
    ''' " Low". With four services: 1 gives "1 High", 4 gives "4 Low", and 6 gives "4 Low". With a
    ''' single service the result is "1 High Low".
    ''' </summary>
    Public Function GetPriorityString(ByVal nPriority As Integer) As String
        GetPriorityString = Nothing

        If (nPriority > Me.m_nMaxNumOfServices) Then
            nPriority = Me.m_nMaxNumOfServices
        End If

        GetPriorityString = nPriority.ToString
        If nPriority = 1 Then
            GetPriorityString += " High"
        End If

        If nPriority = Me.m_nMaxNumOfServices Then
            GetPriorityString += " Low"
        End If

    End Function

    Private Sub _readConfigurationSettings(ByVal app As Applications.Application)
        ' Only the first device application's device supplies services and event settings.
        Dim obj As Device = app.DeviceApplications(0).Device
        Dim _sEvent As New SysEventMngrNodeBase
        Dim oSystemEvent As SystemEvent

        Me._addressBook = app.AddressBook
        Me._services = obj.SupportedServices

        Me.m_nMaxNumOfServices = 0

        If Not Me._services Is Nothing Then
            For Each oService As Devices.Services.Service In Me._services
                If oService.Type <> eServiceType.Clock Then
                    Me.m_nMaxNumOfServices += 1
                End If
            Next
        End If

        ' With no counted services the upper bound is -1, which gives an empty label array. Index
        ' n holds the label for priority n+1.
        ReDim Me.m_arrPriorityStrings(Me.m_nMaxNumOfServices - 1)
        For nIdx As Integer = 0 To Me.m_nMaxNumOfServices - 1
            Me.m_arrPriorityStrings(nIdx) = Me.GetPriorityString(nIdx + 1)
        Next

        Me._eventSettings = obj.EventSettings
        Me._bSysEventSupported = obj.SystemEventSupported
        ' System event states are kept only when the device supports system events. Otherwise
        ' _systemEventStates stays Nothing.
        If _bSysEventSupported Then
            oSystemEvent = _sEvent.BuildSystemEvent(_eventSettings)
            Me._systemEventStates = New List(Of ILogicEventState)(oSystemEvent.States)
        End If
        ' The MaxNum node is required, and its text is converted to an integer. MaxNumForDisplay
        ' is optional and stays 0 when absent. AckManagement defaults to True when absent.
        Me._iMaxNumEvent = _eventSettings.SelectSingleNode(XML_MAX_EVENT).FirstChild.Value
        If Not Me._eventSettings.SelectSingleNode(XML_MAX_DISP_EVENT) Is Nothing Then
            Me._iMaxDisplayEvent = _eventSettings.SelectSingleNode(XML_MAX_DISP_EVENT).FirstChild.Value
        End If
        If Not Me._eventSettings.SelectSingleNode(XML_UIACK_EVENT) Is Nothing Then
            Me._bUIAck = _eventSettings.SelectSingleNode(XML_UIACK_EVENT).FirstChild.Value
        Else
            Me._bUIAck = True   'default value
        End If
    End Sub

#End Region

End Class
