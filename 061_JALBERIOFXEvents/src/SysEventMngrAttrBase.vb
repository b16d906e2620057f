' Reads and writes system and trend event settings in an attribute-based XML layout, using the
' event building helpers inherited from EventMngrAttrBase. BuildSystemEvent and BuildTrendEvent
' create event objects from configuration, and BuildTrendEvent then attaches parameters to each
' state. UpdateSystemEvent and UpdateTrendEvent lay priorities, display names, treatments and
' parameters over an event that already exists. SaveTrendEvent goes the other way and turns a
' trend event's enabled states back into a TrendEvent node. The static event type picks which
' private _UpdateStates overload runs, and only the trend overload reaches _UpdateParameters.
Option Explicit On

Imports System.Xml

Imports JALBERIO.Common.Events
Imports JALBERIO.Common.Utilities
Imports JALBERIO.Common.Items
Imports JALBERIO.FX.Types

Namespace JALBERIO.FX.Events

Public Class SysEventMngrAttrBase
  Inherits EventMngrAttrBase

  Private Const XML_ELEM_SYSTEM_EVENTS As String = "SystemEvents"
  Private Const XML_ELEM_TREND_EVENT As String = "TrendEvent"
  Private Const XML_ELEM_PARAMETERS As String = "Parameters"
  Private Const XML_ELEM_PARAM As String = "Param"
  Private Const XML_ATTR_PARAM_VALUE As String = "Value"
  Private Const XML_ATTR_PARAM_KEY As String = "Key"

  'Event states known by FX
  Private Const XML_EVENT_STATE_BROADCAST As String = "Broadcast"
  Private Const XML_EVENT_STATE_ENABLED As String = "Enabled"

#Region "Building events"

  ''' <summary>
  ''' Builds predefined system events.
  ''' </summary>
  Public Function BuildSystemEvent(ByVal eventSettings As XmlElement) As SystemEvent
    ' The path is SystemEvents followed by the base class's event element name, and only the first
    ' match is used; DirectCast throws InvalidCastException if innerBuildEvent returns anything
    ' other than a SystemEvent.
    Dim eventNode As XmlNode = eventSettings.SelectSingleNode(String.Format("{0}{1}{2}", XML_ELEM_SYSTEM_EVENTS, "/", XML_ELEM_EVENT))
    Dim sysEvent As SystemEvent = DirectCast(innerBuildEvent(eventNode), SystemEvent)

    Return sysEvent
  End Function

  Public Function BuildTrendEvent(ByVal trendSettings As XmlElement, ByVal typeBuilder As TypeBuilderEx) As TrendEvent
    Dim trendEvent As TrendEvent
    Dim trendEventEl As XmlElement
    Dim stateNd As XmlNode
    Dim paramNd As XmlNode
    Dim trendEvState As TrendEventState
    Dim paramBuilder As Common.ParameterBuilder

    paramBuilder = New Common.ParameterBuilder()

    trendEventEl = trendSettings.SelectSingleNode(XML_ELEM_TREND_EVENT)
    trendEvent = DirectCast(innerBuildEvent(trendEventEl), TrendEvent)

    stateNd = trendEventEl.SelectSingleNode(XML_ELEM_EVENT_STATES)
    'Build parameters for each trend event state
    For Each trendEvState In trendEvent.States
      ' Each state takes its parameters from the first child of the states node whose Name element
      ' text equals the state's name. A state with no such child keeps whatever EventParameters
      ' innerBuildEvent gave it.
      For Each paramNd In stateNd.ChildNodes
        ' FirstChild.Value is the text of the Name element, so every child of the states node
        ' needs a Name element with text.
        If trendEvState.Name = paramNd.SelectSingleNode("Name").FirstChild.Value Then
          trendEvState.EventParameters = paramBuilder.BuildParameters(paramNd.SelectSingleNode(XML_ELEM_PARAMETERS))
          Exit For
        End If
      Next paramNd
    Next trendEvState

    Return trendEvent
  End Function

  ''' <summary>
  ''' Returns a TrendEvent node that is created by xmldoc but not appended anywhere, so the caller
  ''' places it. It holds only enabled states, and the result is Nothing when no state is enabled.
  ''' </summary>
  Public Function SaveTrendEvent(ByVal xmldoc As XmlDocument, ByVal trendEvent As TrendEvent) As XmlNode
    Dim trdEventNode As XmlNode
    Dim eventStsNode As XmlNode
    Dim eventPrioritiesNode As XmlNode = Nothing
    Dim eventStateNode As XmlNode
    Dim eventStateParamsNode As XmlNode
    Dim trendEvState As TrendEventState
    Dim paramNodeVals() As String
    Dim eventTreatsNode As XmlNode
    Dim eventPriorityNode As XmlNode
    Dim prioritiesArr() As String
    Dim broadcastInt16 As Int16
    Dim paramNode As JALBERIO.Common.Services.IParameter
    Dim paramNodeVals2() As String
    Dim msgNode As XmlNode
    Dim notification As Notification
    Dim msgNodeVals() As String
    Dim stateNodeVals() As String
    Dim prioritiesNodeVals() As String
    Dim msgNodeVals2() As String
    Dim trendEventEnabled As Boolean = False

    'Build XML containing trend event settings
    trdEventNode = xmldoc.CreateNode(XmlNodeType.Element, XML_ELEM_TREND_EVENT, "")

    ' The priorities node is built here but attached only at the end, once an enabled state shows
    ' the event will be written.
    If Not trendEvent.NotificationPriorities Is Nothing Then
      eventPrioritiesNode = xmldoc.CreateNode(XmlNodeType.Element, XML_ELEM_EVENT_PRIORITIES, "")
      For index As Integer = 0 To trendEvent.NotificationPriorities.Length - 1
        ReDim prioritiesArr(1)
        ' Each priority is passed to XMLUtility.AddNode as name=value strings, for example
        ' ServiceID=<GetServiceID result> and Priority=2.
        prioritiesArr(0) = String.Concat("ServiceID=", GetServiceID(trendEvent.NotificationPriorities(index).serviceType))
        prioritiesArr(1) = String.Concat("Priority=", trendEvent.NotificationPriorities(index).priority.ToString)
        prioritiesNodeVals = prioritiesArr
        'Set the node containing the notification priority
        eventPriorityNode = XMLUtility.AddNode(xmldoc, eventPrioritiesNode, XML_ELEM_EVENT_NOTIFYPRIORITY, Nothing, prioritiesNodeVals)
      Next
    End If

    'Set the node containing the events states
    eventStsNode = XMLUtility.AddNode(xmldoc, trdEventNode, XML_ELEM_EVENT_STATES)
    'Build event states
    For Each trendEvState In trendEvent.States
      ' Disabled states are skipped together with their parameters and treatments.
      If trendEvState.IsEnabled Then
        trendEventEnabled = True
        ReDim stateNodeVals(1)
        ' CInt(True) is -1 in VB, so the negation writes Broadcast=1 for a broadcasting state and
        ' Broadcast=0 otherwise.
        stateNodeVals(0) = String.Concat(XML_EVENT_STATE_BROADCAST, "=", (-CInt(trendEvState.IsBroadcast)).ToString())
        stateNodeVals(1) = String.Concat("DisplayName=", trendEvState.DisplayName.ToString)
        'Set the node containing the state informations
        eventStateNode = XMLUtility.AddNode(xmldoc, eventStsNode, XML_ELEM_EVENT_STATE, Nothing, stateNodeVals)
        eventStateParamsNode = XMLUtility.AddNode(xmldoc, eventStateNode, XML_ELEM_PARAMETERS)

        'Set the state parameters
        For Each paramNode In trendEvState.EventParameters
          ReDim paramNodeVals2(1)
          paramNodeVals2(0) = String.Concat(XML_ATTR_PARAM_KEY, "=", paramNode.Key)
          paramNodeVals2(1) = String.Concat(XML_ATTR_PARAM_VALUE, "=", paramNode.Value.ToString)
          paramNodeVals = paramNodeVals2

          XMLUtility.AddNode(xmldoc, eventStateParamsNode, XML_ELEM_PARAM, Nothing, paramNodeVals)
        Next paramNode

        ' A treatments node appears only for states that have a Treatments collection, with
        ' ServiceID, Message and DestinationKey for each notification.
        If Not trendEvState.Treatments Is Nothing Then
          'Set the desired treatment
          eventTreatsNode = XMLUtility.AddNode(xmldoc, eventStateNode, XML_ELEM_EVENT_TREATS)
          For Each notification In trendEvState.Treatments
            ReDim msgNodeVals(2)
            msgNodeVals(0) = String.Concat("ServiceID=", GetServiceID(notification.ServiceType))
            msgNodeVals(1) = String.Concat("Message=", notification.Message.ToString)
            msgNodeVals(2) = String.Concat("DestinationKey=", notification.DestinationKey)
            msgNodeVals2 = msgNodeVals
            'Set the trend event treatment
            msgNode = XMLUtility.AddNode(xmldoc, eventTreatsNode, XML_ELEM_EVENT_TREAT, Nothing, msgNodeVals2)
          Next notification
        End If
      End If
    Next trendEvState
    If trendEventEnabled Then
      If Not eventPrioritiesNode Is Nothing Then
        ' InsertBefore puts the priorities element ahead of the states element, although the
        ' states element was appended first.
        trdEventNode.InsertBefore(eventPrioritiesNode, eventStsNode)
      End If
      Return trdEventNode
    Else
      Return Nothing
    End If
  End Function

  ''' <summary>
  ''' Priorities are always replaced with whatever innerBuildPriorities returns for the priorities
  ''' node, while states are updated only when a states node exists. The same instance is returned.
  ''' </summary>
  Public Function UpdateSystemEvent(ByVal systemEvent As SystemEvent, ByVal eventNode As XmlNode) As BaseEvent
    Dim priorities As NotificationPriority() = Nothing
    Dim prioritiesNode As XmlNode = eventNode.SelectSingleNode(XML_ELEM_EVENT_PRIORITIES)
    'Build predefined priorities
    priorities = Me.innerBuildPriorities(prioritiesNode)
    systemEvent.NotificationPriorities = priorities
    'Get event states
    Dim statesNode As XmlNode = eventNode.SelectSingleNode(XML_ELEM_EVENT_STATES)
    If Not statesNode Is Nothing Then
      Me._UpdateStates(systemEvent, statesNode)
    End If

    Return systemEvent
  End Function

  ''' <summary>
  ''' Unlike UpdateSystemEvent, the existing priorities stay in place when the element has no
  ''' priorities child.
  ''' </summary>
  Public Sub UpdateTrendEvent(ByVal trendEvent As TrendEvent, ByVal trendEventEl As XmlElement)
    Dim priorities() As NotificationPriority
    'Get the predefined priorities
    Dim evPri As XmlNode = trendEventEl.SelectSingleNode(XML_ELEM_EVENT_PRIORITIES)
    Dim evStates As XmlNode
    If Not evPri Is Nothing Then
      priorities = Me.innerBuildPriorities(evPri)
      trendEvent.NotificationPriorities = priorities
    End If
    'Get event states
    If Not trendEventEl Is Nothing Then
      evStates = trendEventEl.SelectSingleNode(XML_ELEM_EVENT_STATES)
      If Not evStates Is Nothing Then
        Me._UpdateStates(trendEvent, evStates)
      End If
    End If
  End Sub

  ''' <summary>
  ''' Matches each event state to a child of statesNode and marks the matched state enabled. States
  ''' with no match keep their previous flags, and SaveTrendEvent later writes only the enabled
  ''' ones.
  ''' </summary>
  Private Sub _UpdateStates(ByVal tEvent As TrendEvent, ByVal statesNode As XmlNode)
    Dim evStateNode As XmlNode
    Dim eventStateNode As XmlNode
    Dim eventStateNodeVeriable As XmlNode
    Dim evState As TrendEventState
    Dim notifications As Notifications
    Dim enabled As Boolean
    Dim broadcast As Boolean
    Dim evStateParams As XmlNode
    Dim parameterName As String
    Dim parameterTestName As String = Nothing

    parameterName = Nothing
    'For each state into the JALBERIO TrendEvent
    For Each evState In tEvent.States
      'Find the status node from the config file
      For Each evStateNode In statesNode.ChildNodes
        'Parse the state Node
        parameterName = evStateNode.Attributes.GetNamedItem(XML_ATTR_EVENT_STATE_DISPLAY_NAME).Value
        ' VB converts the attribute text to Boolean implicitly, so the 1 or 0 written by
        ' SaveTrendEvent reads back as True or False. Every child needs both attributes, because
        ' they are read before the comparison.
        broadcast = evStateNode.Attributes.GetNamedItem(XML_EVENT_STATE_BROADCAST).Value
        'If the status node is the same as the event state
        If (evState.Name.Contains(parameterName) Or parameterName.Contains(evState.Name)) Then
          evState.DisplayName = parameterName
          evState.IsEnabled = True
          evState.IsBroadcast = broadcast
          'Get the status treatments if any
          eventStateNode = evStateNode.SelectSingleNode(XML_ELEM_EVENT_TREATS)
          If Not eventStateNode Is Nothing Then
            ' Each matched state gets its own Notifications collection, filled by
            ' innerBuildNotifications. Without a treatments node the existing Treatments stay
            ' unchanged.
            notifications = New Notifications()
            Me.innerBuildNotifications(eventStateNode, notifications)
            evState.Treatments = notifications
            notifications = Nothing
          End If
          'Create the parameters
          eventStateNodeVeriable = evStateNode.SelectSingleNode(XML_ELEM_PARAMETERS)

          If Not eventStateNodeVeriable Is Nothing Then
            Me._UpdateParameters(evState, eventStateNodeVeriable)
          End If
          'Get out of the foreach
          Exit For
        End If
      Next evStateNode
    Next evState
  End Sub

  ''' <summary>
  ''' System event states match the Name attribute exactly, and that attribute is read only when
  ''' Type is System_event. On a match DisplayName is set and Treatments is replaced, becoming
  ''' Nothing when no treatments element exists. Enabled and broadcast flags are not changed here.
  ''' </summary>
  Private Sub _UpdateStates(ByVal systemEvent As SystemEvent, ByVal statesNode As XmlNode)
    Dim attributeCollection As XmlAttribute
    Dim evStateNode As XmlNode
    Dim eventStateNode As XmlNode
    Dim eventStateNodeVeriable As XmlNode
    Dim evState As SystemEventState
    Dim notifications As Notifications
    Dim enabled As Boolean
    Dim broadcast As Boolean
    Dim evStateParams As XmlNode
    Dim parameterName As String
    Dim displayedName As String
    Dim parameterTestName As String = Nothing

    parameterName = Nothing
    displayedName = Nothing
    'For each state into the JALBERIO TrendEvent
    For Each evState In systemEvent.States
      'Find the status node from the config file
      For Each evStateNode In statesNode.ChildNodes
        'Parse the state Node
        If systemEvent.Type = eEventType.System_event Then
          attributeCollection = evStateNode.Attributes.GetNamedItem("Name")
          parameterTestName = attributeCollection.Value
        End If
        'If the status node is the same as the event state
        If evState.Name = parameterTestName Then
          displayedName = evStateNode.Attributes.GetNamedItem(XML_ATTR_EVENT_STATE_DISPLAY_NAME).Value
          notifications = Nothing
          'Get the status treatments if any
          eventStateNode = evStateNode.SelectSingleNode(XML_ELEM_EVENT_TREATS)
          If Not eventStateNode Is Nothing Then
            notifications = New Notifications()
            Me.innerBuildNotifications(eventStateNode, notifications)
          End If

          evState.DisplayName = displayedName
          evState.Treatments = notifications
          'Get out of the foreach #2
          Exit For
        End If
      Next evStateNode
    Next evState
  End Sub

  ''' <summary>
  ''' For each existing parameter whose key equals a child's Key attribute, the Value attribute text
  ''' is converted through the parameter's own type. Keys with no matching parameter are ignored.
  ''' The inner loop never exits early, so the last child with a given key wins.
  ''' </summary>
  Private Sub _UpdateParameters(ByVal tEventState As TrendEventState, ByVal paramsNode As XmlNode)
    Dim vv As JALBERIO.Common.Types.Value
    Dim param As JALBERIO.Common.Services.IParameter

    If Not tEventState.EventParameters Is Nothing Then
      For Each param In tEventState.EventParameters
        For Each paramNode As XmlNode In paramsNode
          If param.Key = paramNode.Attributes.GetNamedItem(XML_ATTR_PARAM_KEY).Value Then
            vv = param.Type.CreateValue(paramNode.Attributes.GetNamedItem("Value").Value)
            param.Value = vv
          End If
        Next paramNode
      Next param
    End If

  End Sub

#End Region

End Class
End Namespace
