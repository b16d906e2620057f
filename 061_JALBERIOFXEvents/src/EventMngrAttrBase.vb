' Turns an XML element whose child elements describe events through attributes into an
' EventsCollection. Build walks the children and hands each one to innerBuildEvent. That method
' reads the event's own attributes, then its priorities and states child elements through
' innerBuildPriorities and innerBuildStates, and innerBuildStates calls innerBuildNotifications
' for each state's treats element. The event type read from the type attribute decides which event
' and state classes are created at every level, and comment nodes are skipped at each level.
Imports System.Xml
Imports JALBERIO.Common.Events
Imports JALBERIO.Common.Services
Imports JALBERIO.Common.Utilities

Namespace JALBERIO.FX.Events
Public Class EventMngrAttrBase
    Inherits EventManager

    ''' <summary>
    ''' Fixed identifier given to every System and Trend event built here in place of the key read
    ''' from XML; logic events use their key instead.
    ''' </summary>
    Private Const XML_SYSEVENT_ID As String = "255"

#Region " CTOR "

    Public Sub New()
        MyBase.New()
    End Sub

#End Region

#Region " Methods "

    ''' <summary>
    ''' Returns Nothing for a null element. ExportIndex counts only the non-comment children, so for
    ''' the children comment, A, B the events get 0 and 1.
    ''' </summary>
    Public Overrides Function Build(ByVal el As XmlElement) As EventsCollection
        Dim result As EventsCollection = Nothing

        If el Is Nothing Then Return Nothing
        result = New EventsCollection

        Dim count As Integer
        Dim evt As BaseEvent = Nothing
        For Each n As XmlNode In el.ChildNodes
            If n.NodeType <> XmlNodeType.Comment Then
                evt = innerBuildEvent(n)
                evt.ExportIndex = count

                result.Add(evt)
                count += 1
            End If
        Next

        Return result
    End Function

    ''' <summary>
    ''' The attribute loop finishes before any child element is visited, so eventType is already
    ''' settled when innerBuildStates receives it, whatever order the attributes appear in.
    ''' </summary>
    Protected Overridable Function innerBuildEvent(ByVal eventNode As XmlNode) As BaseEvent
        Dim name As String = Nothing
        Dim key As String = Nothing
        Dim id As String = Nothing
        Dim priorities() As NotificationPriority = Nothing
        Dim states As IList = Nothing
        Dim result As BaseEvent = Nothing
        Dim eventType As eEventType
        Dim broadcast As Boolean
        Dim sendUI As Boolean
        Dim ackRequired As Boolean

        Dim typeSystem As String = EnumStringConverter.EnumToString(Of eEventType)(eEventType.System_event)
        Dim typeLogic As String = EnumStringConverter.EnumToString(Of eEventType)(eEventType.Logic_event)
        Dim typeTrend As String = EnumStringConverter.EnumToString(Of eEventType)(eEventType.Trend_system_event)

        For Each attr As XmlAttribute In eventNode.Attributes
            Select Case attr.Name
                Case "Name"
                    name = attr.Value
                Case XML_ATTR_EVENT_KEY
                    key = attr.Value
                Case XML_ATTR_BROADCAST
                    ' Broadcast, SendUI and AckRequired take the attribute text through VB's
                    ' implicit String to Boolean conversion, so "True" or "False" are accepted and
                    ' text that is not a Boolean throws InvalidCastException.
                    broadcast = attr.Value
                Case XML_ATTR_SEND_UI
                    sendUI = attr.Value
                Case XML_ATTR_ACK_REQUIRED
                    ackRequired = attr.Value
                Case XML_ATTR_TYPE
                    ' Only the System, Logic and Trend strings are matched. Any other value leaves
                    ' eventType at its default.
                    If (attr.Value = typeSystem) Then
                        eventType = eEventType.System_event
                    ElseIf (attr.Value = typeLogic) Then
                        eventType = eEventType.Logic_event
                    ElseIf (attr.Value = typeTrend) Then
                        eventType = eEventType.Trend_system_event
                    End If
            End Select
        Next

        For Each xn As XmlNode In eventNode.ChildNodes()
            If xn.NodeType <> XmlNodeType.Comment Then
                Select Case xn.Name
                    Case XML_ELEM_EVENT_PRIORITIES
                        priorities = innerBuildPriorities(xn)
                    Case XML_ELEM_EVENT_STATES
                        states = innerBuildStates(eventType, xn)
                End Select
            End If
        Next

        ' Logic events keep the key read from XML, while System and Trend events get
        ' XML_SYSEVENT_ID as their identifier; the three flags read above are applied only after
        ' construction.
        Select Case eventType
            Case eEventType.Logic_event
                result = New UserLogicEvent(name, key, priorities, states)
            Case eEventType.System_event
                result = New SystemEvent(name, XML_SYSEVENT_ID, priorities, states)
            Case eEventType.Trend_system_event
                result = New TrendEvent(name, XML_SYSEVENT_ID, priorities, states)
        End Select
        result.Broadcast = broadcast
        result.SendUI = sendUI
        result.AckRequired = ackRequired
        Return result
    End Function

    Protected Overridable Function innerBuildPriorities(ByVal prioritiesNode As XmlNode) As NotificationPriority()
        Dim result() As NotificationPriority
        ' The array is sized by every child node, comments included, so a priorities element with
        ' two entries and one comment yields three slots with the last left Nothing.
        ReDim result(prioritiesNode.ChildNodes.Count - 1)

        ' t and p are declared outside the loop, so an entry missing ServiceID or the priority
        ' attribute keeps the previous entry's value, or the type's default for the first entry.
        Dim t As eServiceType
        Dim i As Integer
        Dim p As Short

        For Each n As XmlNode In prioritiesNode.ChildNodes
            If n.NodeType <> XmlNodeType.Comment Then
                Dim item As New NotificationPriority
                For Each attr As XmlAttribute In n.Attributes
                    Select Case attr.Name
                        Case "ServiceID"
                            t = GetServiceType(attr.Value)
                        Case XML_ATTR_EVENT_PRIORITY
                            ' Implicit conversion of the attribute text to Short; non-numeric text
                            ' or a value outside -32768 to 32767 throws.
                            p = attr.Value
                    End Select
                Next

                item.serviceType = t
                item.priority = p
                result(i) = item
                i += 1
            End If
        Next

        Return result
    End Function

    Protected Overridable Function innerBuildStates(ByVal eventType As eEventType, ByVal statesNode As XmlNode) As IList
        Dim result As IList = Nothing
        Dim hidden As Boolean
        Dim name As String = Nothing
        Dim disp As String = Nothing

        ' Logic and System events share a list of ILogicEventState and Trend events get
        ' ITrendEventState; the element type chosen here has to accept the state classes added
        ' below.
        Select Case eventType
            Case eEventType.Logic_event, eEventType.System_event
                result = New List(Of ILogicEventState)
            Case eEventType.Trend_system_event
                result = New List(Of ITrendEventState)
        End Select

        ' value and disp persist across iterations, so a state lacking those attributes reuses the
        ' previous state's values, whereas treats is cleared after each state.
        Dim [value] As Short
        Dim treats As Notifications = Nothing

        For Each xn As XmlNode In statesNode.ChildNodes()
            If (xn.NodeType <> XmlNodeType.Comment) Then
                hidden = (Not xn.Attributes(XML_ATTR_EVENT_STATE_HIDDEN) Is Nothing)

                For Each attr As XmlAttribute In xn.Attributes
                    Select Case attr.Name
                        Case XML_ATTR_EVENT_STATE_VALUE
                            [value] = attr.Value
                        Case XML_ATTR_EVENT_STATE_DISPLAY_NAME
                            disp = attr.Value
                    End Select
                Next

                For Each nxn As XmlNode In xn.ChildNodes()
                    If (nxn.NodeType <> XmlNodeType.Comment) Then
                        Select Case nxn.Name
                            Case XML_ELEM_EVENT_TREATS
                                ' The fresh Notifications is filled and returned by
                                ' innerBuildNotifications, so treats ends up as this same
                                ' instance.
                                treats = New Notifications
                                treats = innerBuildNotifications(nxn, treats)
                        End Select
                    End If
                Next


                Select Case eventType
                    Case eEventType.Logic_event
                        result.Add(New LogicEventState(name, disp, [value], treats))
                    Case eEventType.System_event
                        result.Add(New SystemEventState(name, disp, [value], treats, False))
                    Case eEventType.Trend_system_event
                        result.Add(New TrendEventState(name, disp, [value], treats))
                End Select

                ' Reset so a following state without a treats element gets Nothing rather than
                ' this state's notifications.
                treats = Nothing
            End If

        Next

        Return result
    End Function

    ''' <summary>
    ''' Appends one Notification per non-comment child to the passed collection and returns that
    ''' same collection; t, message, destination and prim carry over to later children that omit
    ''' them.
    ''' </summary>
    Protected Overridable Function innerBuildNotifications(ByVal treatsNode As XmlNode, ByVal treats As Notifications) As Notifications
        Dim t As eServiceType
        Dim prim As Boolean
        Dim message As String = Nothing
        Dim destination As String = Nothing
        Dim result As Notification

        For Each xn As XmlNode In treatsNode.ChildNodes()
            If (xn.NodeType <> XmlNodeType.Comment) Then
                For Each attr As XmlAttribute In xn.Attributes
                    Select Case attr.Name
                        Case "ServiceID"
                            t = GetServiceType(attr.Value)
                        Case XML_ATTR_TREAT_MSG
                            message = attr.Value
                        Case XML_ATTR_TREAT_DEST
                            destination = attr.Value
                            ' The primary flag is decided by the destination's first character:
                            ' "C100" makes prim False and any other start, such as "G1", makes it
                            ' True; the comparison is case-sensitive.
                            If (destination.StartsWith("C")) Then
                                prim = False
                            Else
                                prim = True
                            End If
                    End Select
                Next

                result = New Notification(t, message, destination, prim)
                treats.Add(result)
            End If
        Next

        Return treats
    End Function

#End Region
End Class
End Namespace
