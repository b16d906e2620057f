' Turns the child nodes of an events XML element into an EventsCollection and numbers each built
' event in document order. Every other override passes straight through to EventMngrAttrBase.
' Build drives the work and calls innerBuildEvent once per non-comment child.
Imports JALBERIO.Common.Utilities
Imports JALBERIO.Common.Events
Imports System.Xml
Imports JALBERIO.Common.Services
Namespace JALBERIO.FX.Events
Public Class ApxEventMngrAttrBase
    Inherits EventMngrAttrBase
    Public Overrides Function Build(ByVal el As System.Xml.XmlElement) As EventsCollection
        Dim nCount As Integer
        Dim n As XmlNode
        Dim ev As BaseEvent = Nothing
        Dim evs As New EventsCollection
        ' A missing element yields Nothing rather than an empty collection, so callers must check
        ' for it.
        If el Is Nothing Then Return Nothing
        evs = New EventsCollection
        For Each n In el.ChildNodes
            ' Only comment nodes are skipped; any other child, including text nodes, goes to
            ' innerBuildEvent.
            If (n.NodeType <> XmlNodeType.Comment) Then
                ev = innerBuildEvent(n)
                ' ExportIndex counts only built events: for children comment, A, B it gives A 0
                ' and B 1.
                ev.ExportIndex = nCount
                evs.Add(ev)
                nCount += 1
            End If
        Next
        Return evs
    End Function 'Build

    ''' <summary>
    ''' Saving and the remaining build steps delegate unchanged to the base class.
    ''' </summary>
    Public Overrides Function SaveEventsArea(ByVal xmlDoc As System.Xml.XmlDocument, ByVal oEvents As EventsCollection) As System.Xml.XmlNode
        Return MyBase.SaveEventsArea(xmlDoc, oEvents)
    End Function

    ''' <summary>
    ''' builds one event
    ''' </summary>
    Protected Overrides Function innerBuildEvent(ByVal eventNode As System.Xml.XmlNode) As BaseEvent
        Return MyBase.innerBuildEvent(eventNode)
    End Function

    Protected Overrides Function innerBuildPriorities(ByVal prioritiesNode As System.Xml.XmlNode) As NotificationPriority()
        Return MyBase.innerBuildPriorities(prioritiesNode)
    End Function

    ''' <summary>
    ''' builds eventStates
    ''' </summary>
    Protected Overrides Function innerBuildStates(ByVal eventType As JALBERIO.Common.Events.eEventType, ByVal statesNode As System.Xml.XmlNode) As System.Collections.IList
        Return MyBase.innerBuildStates(eventType, statesNode)
    End Function

    Protected Overrides Function innerBuildNotifications(ByVal treatsNode As System.Xml.XmlNode, ByVal treats As Notifications) As Notifications
        Return MyBase.innerBuildNotifications(treatsNode, treats)
    End Function

End Class
End Namespace
