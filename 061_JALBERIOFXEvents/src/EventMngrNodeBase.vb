' Builds an EventsCollection from XML in which event data sits in child elements and their text
' rather than in attributes. Build chooses the event type from each child's element name, reads
' the broadcast, UI and acknowledgement flags from its attributes, and passes the node to
' innerBuildEvent. That method collects the name, key, priorities and states, calling
' innerBuildPriorities and innerBuildStates, and innerBuildStates calls innerBuildNotifications
' for each state's treats element. Text values are taken from each element's first child node, so
' reading an element with no content throws NullReferenceException.
Imports System.Xml
Imports JALBERIO.Common.Events
Imports JALBERIO.Common.Utilities
Imports JALBERIO.Common.Services
Namespace JALBERIO.FX.Events

Public Class EventMngrNodeBase
    Inherits EventManager

    ' Events consts
    Private Const XML_ELEM_EVENT_NAME As String = "Name"
    ''' <summary>
    ''' ItemKey and ID are both accepted as the event key; whichever appears last in the event
    ''' element wins.
    ''' </summary>
    Private Const XML_ELEM_EVENT_KEY As String = "ItemKey"
    Private Const XML_ELEM_EVENT_ID As String = "ID"
    Protected Const XML_ELEM_NODE_EVENT_PRIORITIES As String = "Priorities"
    Private Const XML_ELEM_EVENT_SERVICE As String = "Service"
    Private Const XML_ELEM_EVENT_PRIORITY As String = "Priority"

    ' Event States const
    Protected Const XML_ELEM_NODE_STATE_TREATS As String = "Treats"

    ' Notification consts
    Private Const XML_ELEM_TREAT_ID As String = "ID"
    Private Const XML_ELEM_TREAT_MESSAGE As String = "Message"
    Private Const XML_ELEM_TREAT_DESTINATION As String = "Destination"
    Private Const XML_ELEM_TREAT_GROUP_DESTINATION As String = "GroupDestination"


    Protected Const XML_ELEM_EVENT_STATE_NAME As String = "Name"
    Protected Const XML_ELEM_EVENT_STATE_DISPLAY_NAME As String = "DispName"
    Private Const XML_ELEM_EVENT_STATE_VALUE As String = "Value"
    Private moSystemEvent As SystemEvent

#Region " CTOR "

    Public Sub New()
        MyBase.New()

    End Sub

    Public Sub New(ByVal systemEvent As SystemEvent)
        moSystemEvent = systemEvent
    End Sub
#End Region

#Region " Methods "

    ''' <summary>
    ''' Returns Nothing for a null element. Each non-comment child must carry all three flag
    ''' attributes: a missing one makes Attributes return Nothing and reading Value throws
    ''' NullReferenceException, while text not convertible to Boolean throws InvalidCastException.
    ''' </summary>
    Public Overrides Function Build(ByVal el As XmlElement) As EventsCollection

        Dim result As EventsCollection = Nothing
        Dim broadcast, sendUI, ackRequired As Boolean
        Dim count As Integer

        If el Is Nothing Then Return Nothing
        result = New EventsCollection

        Dim event1 As BaseEvent = Nothing
        Dim sysMngr As SysEventMngrNodeBase

        For Each n As XmlNode In el.ChildNodes
            If n.NodeType <> XmlNodeType.Comment Then
                broadcast = CType(n.Attributes(XML_ATTR_BROADCAST).Value, Boolean)
                sendUI = CType(n.Attributes(XML_ATTR_SEND_UI).Value, Boolean)
                ackRequired = CType(n.Attributes(XML_ATTR_ACK_REQUIRED).Value, Boolean)

                ' The element name alone chooses System or Logic, so Trend events are never built
                ' by this method.
                If n.Name = XML_ELEM_SYSTEM_EVENT Then
                    sysMngr = New SysEventMngrNodeBase
                    event1 = innerBuildEvent(n, eEventType.System_event)
                ElseIf n.Name = XML_ELEM_EVENT Then
                    event1 = innerBuildEvent(n, eEventType.Logic_event)
                End If

                event1.Broadcast = broadcast
                event1.SendUI = sendUI
                event1.AckRequired = ackRequired
                ' ExportIndex is the position among non-comment children, starting at 0.
                event1.ExportIndex = count
                result.Add(event1)
                count += 1
            End If
        Next

        Return result

    End Function

    ''' <summary>
    ''' Child elements are visited in document order, and later duplicates overwrite earlier ones.
    ''' System and Trend events are built with Nothing priorities even when a priorities element was
    ''' parsed; only Logic events keep them, and any other type returns Nothing.
    ''' </summary>
    Protected Overridable Function innerBuildEvent(ByVal eventNode As XmlNode, _
                                                   ByVal eventType As eEventType) As BaseEvent
        Dim name As String = Nothing
        Dim key As String = Nothing
        Dim id As String = Nothing
        Dim priorities() As NotificationPriority = Nothing
        Dim states As IList = Nothing

        For Each xn As XmlNode In eventNode.ChildNodes()
            If xn.NodeType <> XmlNodeType.Comment Then
                Select Case xn.Name
                    Case XML_ELEM_EVENT_NAME
                        name = xn.FirstChild.Value

                    Case XML_ELEM_EVENT_KEY, XML_ELEM_EVENT_ID
                        key = xn.FirstChild.Value

                    Case XML_ELEM_NODE_EVENT_PRIORITIES
                        priorities = innerBuildPriorities(xn)

                    Case XML_ELEM_EVENT_STATES
                        states = innerBuildStates(xn, eventType)
                End Select
            End If
        Next

        Select Case eventType
            Case eEventType.System_event
                Return New SystemEvent(name, key, Nothing, states)
            Case eEventType.Trend_system_event
                Return New TrendEvent(name, key, Nothing, states)
            Case eEventType.Logic_event
                Return New UserLogicEvent(name, key, priorities, states)
            Case Else
                Return Nothing
        End Select
    End Function


    Protected Overridable Function innerBuildPriorities(ByVal prioritiesNode As XmlNode) As NotificationPriority()
        Dim result() As NotificationPriority
        ' Sized from all child nodes, comments included, so two entries plus one comment give a
        ' length-3 array whose slot 2 stays Nothing.
        ReDim result(prioritiesNode.ChildNodes.Count - 1)

        ' serviceType and priority live outside the loop, so an entry without a Service or
        ' Priority element inherits the previous entry's value.
        Dim serviceType As eServiceType
        Dim i As Integer
        Dim priority As Short

        For Each n As XmlNode In prioritiesNode.ChildNodes
            If n.NodeType <> XmlNodeType.Comment Then
                Dim item As New NotificationPriority
                For Each xn As XmlNode In n.ChildNodes()
                    If (xn.NodeType <> XmlNodeType.Comment) Then
                        Select Case xn.Name
                            Case XML_ELEM_EVENT_SERVICE
                                serviceType = CType(GetServiceType(xn.FirstChild.Value), eServiceType)
                            Case XML_ELEM_EVENT_PRIORITY
                                ' CType parses the text, so "3" becomes 3; non-numeric or
                                ' out-of-range text throws.
                                priority = CType(xn.FirstChild.Value, Short)
                        End Select
                    End If
                Next


                item.serviceType = CType(serviceType, eServiceType)
                item.priority = priority

                result(i) = item
                i += 1
            End If
        Next

        Return result
    End Function

    Protected Overridable Function innerBuildStates(ByVal statesNode As XmlNode, ByVal eventType As eEventType) As IList
        Dim result As IList = Nothing
        Dim hidden As Boolean
        Dim name As String = Nothing
        Dim disp As String = Nothing

        Select Case eventType
            Case eEventType.System_event
                result = New List(Of ILogicEventState)
            Case eEventType.Logic_event
                result = New List(Of ILogicEventState)
            Case eEventType.Trend_system_event
                result = New List(Of ITrendEventState)
        End Select

        Dim [value] As Short
        Dim treats As Notifications = Nothing
        Dim state As SystemEventState

        For Each xn As XmlNode In statesNode.ChildNodes()
            If (xn.NodeType <> XmlNodeType.Comment) Then
                ' Hidden is true when the hidden attribute exists at all, whatever its value, and
                ' only System states receive it.
                hidden = (Not xn.Attributes(XML_ATTR_EVENT_STATE_HIDDEN) Is Nothing)

                For Each nxn As XmlNode In xn.ChildNodes()
                    If (nxn.NodeType <> XmlNodeType.Comment) Then
                        Select Case nxn.Name
                            Case XML_ELEM_EVENT_STATE_NAME
                                name = nxn.FirstChild.Value
                            Case XML_ELEM_EVENT_STATE_DISPLAY_NAME
                                disp = nxn.FirstChild.Value
                            Case XML_ELEM_EVENT_STATE_VALUE
                                [value] = CType(nxn.FirstChild.Value, Short)
                            Case XML_ELEM_NODE_STATE_TREATS
                                treats = New Notifications
                                treats = innerBuildNotifications(nxn, treats)
                        End Select
                    End If
                Next


                ' For System and Trend states a missing display name falls back to the name, so
                ' Name "Open" without DispName gives the display "Open"; Logic states keep
                ' Nothing. Trend states are created without treats.
                Select Case eventType
                    Case eEventType.System_event
                        If disp Is Nothing Then disp = name
                        state = New SystemEventState(name, disp, [value], treats, hidden)
                        result.Add(state)
                    Case eEventType.Logic_event
                        result.Add(New LogicEventState(name, disp, [value], treats))
                    Case eEventType.Trend_system_event
                        If disp Is Nothing Then disp = name
                        state = New TrendEventState(name, disp, [value])
                        result.Add(state)
                End Select

                ' name, disp and treats are cleared for each state, but value is not, so a state
                ' without a Value element reuses the previous state's value.
                name = Nothing

                disp = Nothing
                treats = Nothing

            End If
        Next

        Return result
    End Function

    ''' <summary>
    ''' Each treat's own child elements are scanned, since For Each over a node enumerates its
    ''' children. Values persist across treats that omit an element, and the collection passed in is
    ''' filled and returned.
    ''' </summary>
    Protected Overridable Function innerBuildNotifications(ByVal treatsNode As XmlNode, _
                                                           ByVal treats As Notifications) As Notifications
        Dim t As eServiceType
        Dim message As String = Nothing
        Dim destination As String = Nothing
        Dim group_destination As Boolean
        Dim result As Notification

        For Each xn As XmlNode In treatsNode.ChildNodes()
            If (xn.NodeType <> XmlNodeType.Comment) Then
                For Each x As XmlNode In xn
                    If (x.NodeType <> XmlNodeType.Comment) Then
                        Select Case x.Name
                            Case XML_ELEM_TREAT_ID
                                t = GetServiceType(x.FirstChild.Value)
                            Case XML_ELEM_TREAT_MESSAGE
                                message = x.FirstChild.Value
                            Case XML_ELEM_TREAT_DESTINATION
                                destination = x.FirstChild.Value
                            Case XML_ELEM_TREAT_GROUP_DESTINATION
                                ' The text is converted to Boolean implicitly, so "true" gives
                                ' True, and the result is passed as the fourth Notification
                                ' argument.
                                group_destination = x.FirstChild.Value
                        End Select
                    End If
                Next

                result = New Notification(t, message, destination, group_destination)
                treats.Add(result)
            End If

        Next

        Return treats

    End Function

#End Region
End Class

End Namespace
