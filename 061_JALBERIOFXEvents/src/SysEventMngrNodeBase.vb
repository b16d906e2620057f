' Does the same build, update and state-matching work for system and trend events, but for an
' element-based XML layout: most values are child element text, and only Enabled and Broadcast are
' attributes. BuildSystemEvent and BuildTrendEvent pass the event type explicitly to the inherited
' innerBuildEvent. The Update methods lay priorities, display names, treatments, flags and
' parameter values over existing events. States are matched by numeric value rather than by name.
Imports System.Xml

Imports JALBERIO.Common.Events
Imports JALBERIO.Common.Items
Imports JALBERIO.FX.Types

Namespace JALBERIO.FX.Events

Public Enum eTrendEventStateID
  Buffer_full = 0
  Periodic_Offload = 1
End Enum

Public Class SysEventMngrNodeBase
  Inherits EventMngrNodeBase

  Private Const XML_ELEM_CONFIG_EVENT As String = "Event"
  Private Const XML_ELEM_SYSTEM_EVENTS As String = "SystemEvents"
  Private Const XML_ELEM_TREND_EVENTS As String = "TrendEvents"
  Private Const XML_ELEM_TREND_EVENT As String = "TrendEvent"
  Private Const XML_ELEM_PARAMETERS As String = "Parameters"
  Private Const XML_ELEM_PARAM As String = "Param"
  Private Const XML_ELEM_TREATMENT As String = "Treatment"
  Private Const XML_ELEM_PARAM_VALUE As String = "Value"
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
    ' This is the XPath SystemEvents/Event with the first match only; DirectCast throws if
    ' innerBuildEvent returns anything other than a SystemEvent.
    Dim eventNode As XmlNode = eventSettings.SelectSingleNode(String.Format("{0}{1}{2}", XML_ELEM_SYSTEM_EVENTS, "/", XML_ELEM_CONFIG_EVENT))
    Dim sysEvent As SystemEvent = DirectCast(innerBuildEvent(eventNode, eEventType.System_event), SystemEvent)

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
    trendEvent = DirectCast(innerBuildEvent(trendEventEl, eEventType.Trend_system_event), TrendEvent)

    stateNd = trendEventEl.SelectSingleNode(XML_ELEM_EVENT_STATES)
    'Build parameters for each trend event state
    For Each trendEvState In trendEvent.States
      For Each paramNd In stateNd.ChildNodes
        ' Parameters are linked here through each state node's Name element text, although the
        ' trend _UpdateStates later matches states by ID. The first matching node wins.
        If trendEvState.Name = paramNd.SelectSingleNode("Name").FirstChild.Value Then
          trendEvState.EventParameters = paramBuilder.BuildParameters(paramNd.SelectSingleNode(XML_ELEM_PARAMETERS))
          Exit For
        End If
      Next paramNd
    Next trendEvState

    Return trendEvent
  End Function


  ''' <summary>
  ''' Priorities come from the node-format priorities element and always replace the current ones,
  ''' while states are updated only when a states element exists.
  ''' </summary>
  Public Function UpdateSystemEvent(ByVal systemEvent As SystemEvent, ByVal eventNode As XmlNode) As BaseEvent
    'get predefined priorities
    Dim priorities As NotificationPriority() = Nothing
    Dim prioritiesNode As XmlNode = eventNode.SelectSingleNode(XML_ELEM_NODE_EVENT_PRIORITIES)
    'Build predefined priorities
    priorities = Me.innerBuildPriorities(prioritiesNode)
    systemEvent.NotificationPriorities = priorities
    'get event states
    Dim statesNode As XmlNode = eventNode.SelectSingleNode(XML_ELEM_EVENT_STATES)
    If Not statesNode Is Nothing Then
      Me._UpdateStates(systemEvent, statesNode)
    End If

    Return systemEvent
  End Function

  ''' <summary>
  ''' trendEventEl goes straight to _UpdateStates as the container of state nodes, so callers pass
  ''' the states element itself. Priorities come from a separate element and keep their old value
  ''' when that element is Nothing.
  ''' </summary>
  Public Sub UpdateTrendEvent(ByVal trendEvent As TrendEvent, ByVal trendEventEl As XmlElement, ByVal prioritiesEl As XmlElement)
    Dim priorities() As NotificationPriority
    'get the predefined priorities
    If Not prioritiesEl Is Nothing Then
      priorities = Me.innerBuildPriorities(prioritiesEl)
      trendEvent.NotificationPriorities = priorities
    End If
    'get event states
    If Not trendEventEl Is Nothing Then
      Me._UpdateStates(trendEvent, trendEventEl)
    End If
  End Sub

  ''' <summary>
  ''' A state matches the first child whose integer Value element equals evState.Value; for example,
  ''' a child with Value text 1 updates the state whose Value is 1. The Name and Value elements are
  ''' read only for System_event types, otherwise parameterValue keeps its initial 0. Integer.Parse
  ''' throws FormatException on text that is not numeric.
  ''' </summary>
  Private Sub _UpdateStates(ByVal systemEvent As SystemEvent, ByVal statesNode As XmlNode)
    Dim stateName As XmlNode
    Dim evStateNode As XmlNode
    Dim eventStateNode As XmlNode
    Dim evState As SystemEventState
    Dim notifications As Notifications

    Dim parameterName As String = Nothing
    Dim parameterValue As Integer
    Dim displayedName As String
    displayedName = Nothing

    'for each state into the JALBERIO SimpleEvent
    For Each evState In systemEvent.States
      'find the status node from the config file
      For Each evStateNode In statesNode.ChildNodes
        'parse the state Node
        If systemEvent.Type = eEventType.System_event Then
          stateName = evStateNode.SelectSingleNode("Name")
          parameterName = stateName.FirstChild.Value
          parameterValue = Integer.Parse(evStateNode.SelectSingleNode("Value").FirstChild.Value)
        End If
        'if the status node is the same as the event state
        If evState.Value = parameterValue Then
          displayedName = evStateNode.SelectSingleNode(XML_ELEM_EVENT_STATE_DISPLAY_NAME).FirstChild.Value
          notifications = Nothing
          'get the status treatments if any
          eventStateNode = evStateNode.SelectSingleNode(XML_ELEM_NODE_STATE_TREATS)
          If Not eventStateNode Is Nothing Then
            notifications = New Notifications()
            Me.innerBuildNotifications(eventStateNode, notifications)
          End If

          evState.DisplayName = displayedName
          evState.Treatments = notifications
          'get out of the foreach #2
          Exit For
        End If
      Next evStateNode
    Next evState
  End Sub

  ''' <summary>
  ''' Every child is fully parsed before the comparison: display name text, integer ID, and the
  ''' Enabled and Broadcast attributes. Each child therefore needs all four, or the loop throws. The
  ''' state whose Value equals the ID gets the display name, treatments (Nothing when absent), both
  ''' flags and then its parameter values.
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
    Dim parameterName As String = Nothing
    Dim parameterValue As Integer
    Dim displayedName As String
    displayedName = Nothing
    'for each state into the JALBERIO TrendEvent
    For Each evState In tEvent.States
      'find the status node from the config file
      For Each evStateNode In statesNode.ChildNodes
        'parse the state Node
        displayedName = evStateNode.SelectSingleNode(XML_ELEM_EVENT_STATE_DISPLAY_NAME).FirstChild.Value
        parameterValue = Integer.Parse(evStateNode.SelectSingleNode("ID").FirstChild.Value)
        ' VB converts the attribute text to Boolean implicitly, so True, False or numeric strings
        ' such as 1 and 0 are accepted.
        enabled = evStateNode.Attributes.GetNamedItem(XML_EVENT_STATE_ENABLED).Value
        broadcast = evStateNode.Attributes.GetNamedItem(XML_EVENT_STATE_BROADCAST).Value
        'if the status node is the same as the event state
        If evState.Value = parameterValue Then
          displayedName = evStateNode.SelectSingleNode(XML_ELEM_EVENT_STATE_DISPLAY_NAME).FirstChild.Value
          notifications = Nothing
          'get the status treatments if any
          eventStateNode = evStateNode.SelectSingleNode(XML_ELEM_NODE_STATE_TREATS)
          If Not eventStateNode Is Nothing Then
            notifications = New Notifications()
            Me.innerBuildNotifications(eventStateNode, notifications)
          End If
          evState.DisplayName = displayedName

          evState.Treatments = notifications
          evState.IsBroadcast = broadcast
          evState.IsEnabled = enabled

          'Create the parameters
          eventStateNodeVeriable = evStateNode.SelectSingleNode(XML_ELEM_PARAMETERS)

          If Not eventStateNodeVeriable Is Nothing Then
            Me._UpdateParameters(evState, eventStateNodeVeriable)
          End If

          'get out of the foreach #2
          Exit For
        End If
      Next evStateNode
    Next evState
  End Sub

  ''' <summary>
  ''' The parameter key is compared with the child element's name, either whole or without its first
  ''' character, so key Rate matches an element named Rate or _Rate. The value is the text of that
  ''' element's Value child, converted by the parameter's type. Every matching child is applied in
  ''' turn, so the last one wins.
  ''' </summary>
  Private Sub _UpdateParameters(ByVal tEventState As TrendEventState, ByVal paramsNode As XmlNode)
    Dim vv As JALBERIO.Common.Types.Value
    If Not tEventState.EventParameters Is Nothing Then
      For Each param As JALBERIO.Common.Services.IParameter In tEventState.EventParameters
        For Each paramNode As XmlNode In paramsNode
          If param.Key = paramNode.Name Or param.Key = paramNode.Name.Substring(1) Then 'Note that XML tree have " ' " added to the name

            vv = param.Type.CreateValue(paramNode.SelectSingleNode("Value").FirstChild.Value)
            param.Value = vv
          End If
        Next paramNode
      Next param
    End If

  End Sub

#End Region

End Class
End Namespace
