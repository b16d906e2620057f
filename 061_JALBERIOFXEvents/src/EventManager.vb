Imports JALBERIO.Common.Events
Imports JALBERIO.Common.Utilities
Imports JALBERIO.Common.Services
Imports System.Xml
Namespace JALBERIO.FX.Events

''' <summary>
''' Abstract base that holds the XML element and attribute names shared by the event reading and
''' writing code, plus the mapping between service types and their ID strings. Build is the reading
''' hook left to subclasses, while SaveEventsArea, BuildEventNotificationTags and the two service
''' helpers are shared by all of them.
''' </summary>
Public MustInherit Class EventManager

    ''' <summary>
    ''' Root element name that SaveEventsArea creates and returns; the spelling of the constant's
    ''' name has no effect on the XML, only the string value is written.
    ''' </summary>
    Protected Const XML_ELEM_EVNETS As String = "Events"
    Protected Const XML_ELEM_SYSTEM_EVENT As String = "SystemEvent"
    Protected Const XML_ELEM_EVENT As String = "Event"
    Protected Const XML_ATTR_EVENT_KEY = "ItemKey"
    Protected Const XML_ATTR_TYPE = "Type"
    Protected Const XML_ATTR_NAME = "Name"
    Protected Const XML_ATTR_SEND_UI = "SendUI"
    Protected Const XML_ATTR_ACK_REQUIRED = "AckReq"
    Protected Const XML_ATTR_BROADCAST = "Broadcast"

    'event node for priority assignments
    Protected Const XML_ELEM_EVENT_PRIORITIES As String = "NotificationPriorities"
    ''' <summary>
    ''' Each NotificationPriority sits inside one NotificationPriorities element, which in turn sits
    ''' inside an Event element, and carries a Priority and a ServiceID attribute.
    ''' </summary>
    Protected Const XML_ELEM_EVENT_NOTIFYPRIORITY As String = "NotificationPriority"
    Protected Const XML_ATTR_EVENT_PRIORITY = "Priority"
    Protected Const XML_ATTR_EVENT_SERVICE = "ServiceID"

    'event node for states
    Protected Const XML_ELEM_EVENT_STATES As String = "States"
    ''' <summary>
    ''' SaveEventsArea writes only the DisplayName and Value attributes on a State; the Name and
    ''' Hidden names are available to subclasses for reading.
    ''' </summary>
    Protected Const XML_ELEM_EVENT_STATE As String = "State"
    Protected Const XML_ATTR_EVENT_STATE_DISPLAY_NAME = "DisplayName"
    Protected Const XML_ATTR_EVENT_STATE_VALUE = "Value"
    Protected Const XML_ATTR_EVENT_STATE_NAME = "Name"
    Protected Const XML_ATTR_EVENT_STATE_HIDDEN = "Hidden"

    'event node for treats
    Protected Const XML_ELEM_EVENT_TREATS As String = "Notifications"
    ''' <summary>
    ''' Notification elements are nested under a State's Notifications element, so each notification
    ''' belongs to one state value of one event.
    ''' </summary>
    Protected Const XML_ELEM_EVENT_TREAT As String = "Notification"
    Protected Const XML_ATTR_TREAT_ID = "ServiceID"
    Protected Const XML_ATTR_TREAT_MSG = "Message"
    Protected Const XML_ATTR_TREAT_DEST = "DestinationKey"

    ''' <summary>
    ''' These names are Private, so subclasses cannot refer to them; only BuildEventNotificationTags
    ''' reads them.
    ''' </summary>
    Private Const XML_ELEM_NOTIFICATION_TAGS As String = "NotificationTags"
    Private Const XML_ELEM_TAG_FW_NAME As String = "FW_Name"
    Private Const XML_ELEM_TAG_TOOL_NAME As String = "Tool_Name"
    Private Const XML_ELEM_TAG_DESCRIPTION As String = "Description"

    ''' <summary>
    ''' GetServiceID and GetServiceType map four of these IDs; the web ID is not used by either
    ''' helper.
    ''' </summary>
    Private Const FAX_SERVICE_ID As String = "F2"
    Private Const MAIL_SERVICE_ID As String = "F3"
    Private Const SMS_SERVICE_ID As String = "F4"
    Private Const WEB_SERVICE_ID As String = "F5"
    Private Const PRINTER_SERVICE_ID As String = "F6"

    ''' <summary>
    ''' The base class reads nothing. Subclasses override this to turn the Events element into
    ''' events.
    ''' </summary>
    Public Overridable Function Build(ByVal el As System.Xml.XmlElement) As EventsCollection
        Return Nothing
    End Function


    ''' <summary>
    ''' Each child of NotificationTags gives one tag built from its FW_Name, Tool_Name and
    ''' Description children. A Nothing element gives an empty collection.
    ''' </summary>
    Public Function BuildEventNotificationTags(ByVal notificationTags As XmlElement) As NotificationTags
        Dim n As XmlNode
        Dim ch As XmlNode
        Dim t As NotificationTag
        Dim ts As New NotificationTags
        Dim description As String
        Dim _FW_Name As String = Nothing
        Dim _Tool_Name As String = Nothing
        description = Nothing
        ' Enumerating an XmlElement walks its child nodes, so each direct child of
        ' NotificationTags is taken as one tag.
        n = notificationTags
        If n IsNot Nothing Then
            For Each ch In n
                ' Comment nodes are skipped so they don't produce empty tags; any other child,
                ' whatever its name, adds one tag.
                If (ch.NodeType <> XmlNodeType.Comment) Then
                    For Each lf As XmlNode In ch.ChildNodes
                        ' Names match exactly and case-sensitively; a child with any other name is
                        ' ignored.
                        Select Case lf.Name
                            Case XML_ELEM_TAG_FW_NAME
                                ' An element that is present but has no text gives "". Only the
                                ' first child node's value is read.
                                _FW_Name = ""
                                If lf.FirstChild IsNot Nothing Then _FW_Name = lf.FirstChild.Value
                            Case XML_ELEM_TAG_TOOL_NAME
                                _Tool_Name = ""
                                If lf.FirstChild IsNot Nothing Then _Tool_Name = lf.FirstChild.Value
                            Case XML_ELEM_TAG_DESCRIPTION
                                description = ""
                                If lf.FirstChild IsNot Nothing Then description = lf.FirstChild.Value
                        End Select
                    Next
                    ' A tag is created and added after all of the child's leaves have been read,
                    ' so the order of FW_Name, Tool_Name and Description inside a child does not
                    ' matter.
                    t = New NotificationTag(_FW_Name, _Tool_Name, description)
                    ts.Add(t)
                End If
            Next
        End If
        Return ts
    End Function

    ''' <summary>
    ''' Builds one Events element holding an Event for each item in oEvents, in enumeration order.
    ''' Inside each Event the priorities are written before the states, and each state holds its own
    ''' notifications. For example, an event with Broadcast True, SendUI False and AckRequired True
    ''' gets Broadcast="1" SendUI="0" AckReq="1". oEvents must not be Nothing, because For Each over
    ''' Nothing throws.
    ''' </summary>
    Public Overridable Function SaveEventsArea(ByVal xmlDoc As System.Xml.XmlDocument, ByVal oEvents As EventsCollection) As System.Xml.XmlNode
        Dim node As XmlNode
        Dim cnode As XmlNode
        Dim statenode As XmlNode
        Dim treatnode As XmlNode
        Dim treatitemnode As XmlNode
        ' The Events element stays detached while it is filled and is attached to the document
        ' only once all events are in it.
        Dim evNode As XmlNode = xmlDoc.CreateNode(XmlNodeType.Element, XML_ELEM_EVNETS, "")
        For Each ev As ILogicEvent In oEvents
            node = xmlDoc.CreateNode(XmlNodeType.Element, XML_ELEM_EVENT, "")
            XMLUtility.AddAttribute(xmlDoc, node, XML_ATTR_EVENT_KEY, ev.EventKey)
            XMLUtility.AddAttribute(xmlDoc, node, XML_ATTR_TYPE, EnumStringConverter.EnumToString(Of eEventType)(ev.Type))
            ' CShort(True) is -1, so negating it writes "1" for True and "0" for False.
            XMLUtility.AddAttribute(xmlDoc, node, XML_ATTR_BROADCAST, (-CShort(ev.Broadcast)).ToString)
            XMLUtility.AddAttribute(xmlDoc, node, XML_ATTR_SEND_UI, (-CShort(ev.SendUI)).ToString)
            XMLUtility.AddAttribute(xmlDoc, node, XML_ATTR_ACK_REQUIRED, (-CShort(ev.AckRequired)).ToString)
            XMLUtility.AddAttribute(xmlDoc, node, XML_ATTR_NAME, ev.Name)
            'save priorities
            Dim evPriorities As NotificationPriority() = CType(ev, BaseEvent).NotificationPriorities
            ' The priorities element is left out when there are no priorities. States and
            ' Notifications below are still written when their lists are present but empty.
            If evPriorities IsNot Nothing AndAlso evPriorities.Length > 0 Then
                cnode = xmlDoc.CreateNode(XmlNodeType.Element, XML_ELEM_EVENT_PRIORITIES, "")
                Dim p As NotificationPriority

                For Each p In evPriorities
                    statenode = xmlDoc.CreateNode(XmlNodeType.Element, XML_ELEM_EVENT_NOTIFYPRIORITY, "")
                    XMLUtility.AddAttribute(xmlDoc, statenode, XML_ATTR_EVENT_PRIORITY, p.priority.ToString)
                    ' Priorities and notifications both use the ServiceID attribute, with the same
                    ' ID mapping.
                    XMLUtility.AddAttribute(xmlDoc, statenode, XML_ATTR_EVENT_SERVICE, GetServiceID(p.serviceType))
                    XMLUtility.AppendNode(xmlDoc, cnode, statenode)
                Next
                XMLUtility.AppendNode(xmlDoc, node, cnode)
            End If

            ' When States is Nothing the States element is left out, but an empty list still
            ' writes an empty States element.
            If (ev.States IsNot Nothing) Then
                cnode = xmlDoc.CreateNode(XmlNodeType.Element, XML_ELEM_EVENT_STATES, "")
                For Each state As LogicEventState In ev.States
                    statenode = xmlDoc.CreateNode(XmlNodeType.Element, XML_ELEM_EVENT_STATE, "")
                    XMLUtility.AddAttribute(xmlDoc, statenode, XML_ATTR_EVENT_STATE_DISPLAY_NAME, state.DisplayName)
                    XMLUtility.AddAttribute(xmlDoc, statenode, XML_ATTR_EVENT_STATE_VALUE, state.Value.ToString)

                    ' A state with Treatments set to Nothing gets no Notifications child at all.
                    ' An empty list gets an empty one.
                    If (state.Treatments IsNot Nothing) Then
                        treatnode = xmlDoc.CreateNode(XmlNodeType.Element, XML_ELEM_EVENT_TREATS, "")
                        For Each treat As Notification In state.Treatments
                            treatitemnode = xmlDoc.CreateNode(XmlNodeType.Element, XML_ELEM_EVENT_TREAT, "")
                            XMLUtility.AddAttribute(xmlDoc, treatitemnode, XML_ATTR_TREAT_ID, GetServiceID(treat.ServiceType))
                            XMLUtility.AddAttribute(xmlDoc, treatitemnode, XML_ATTR_TREAT_MSG, treat.Message)
                            XMLUtility.AddAttribute(xmlDoc, treatitemnode, XML_ATTR_TREAT_DEST, treat.DestinationKey)
                            XMLUtility.AppendNode(xmlDoc, treatnode, treatitemnode)
                        Next
                        XMLUtility.AppendNode(xmlDoc, statenode, treatnode)
                    End If
                    XMLUtility.AppendNode(xmlDoc, cnode, statenode)
                Next
                XMLUtility.AppendNode(xmlDoc, node, cnode)
            End If
            ' Each Event is appended only after its priorities and states are complete.
            XMLUtility.AppendNode(xmlDoc, evNode, node)
        Next
        ' An XmlDocument can have only one root element, so the document passed in must not have
        ' one yet.
        xmlDoc.AppendChild(evNode)
        ' The returned node is now the document's root element, so callers can read it from either
        ' the return value or xmlDoc.
        Return evNode
    End Function

    ''' <summary>
    ''' Reverses GetServiceID for the four mapped types. The match is exact and case-sensitive, so
    ''' "f2" is not read as fax. An unmatched ID gives the enum's default value.
    ''' </summary>
    Protected Function GetServiceType(ByVal serviceID As String) As eServiceType
        ' Only these four IDs map back to a type; the web ID falls through to Case Else like any
        ' unknown string.
        Select Case serviceID
            Case FAX_SERVICE_ID
                Return eServiceType.Fax
            Case MAIL_SERVICE_ID
                Return eServiceType.Email
            Case SMS_SERVICE_ID
                Return eServiceType.SMS
            Case PRINTER_SERVICE_ID
                Return eServiceType.Printer
            Case Else
        End Select
    End Function

    ''' <summary>
    ''' A type outside these four cases returns Nothing, because the Select has no Case Else. That
    ''' value is then what gets passed as the ServiceID attribute value.
    ''' </summary>
    Protected Function GetServiceID(ByVal serviceType As eServiceType) As String
        Select Case serviceType
            Case eServiceType.Fax
                Return FAX_SERVICE_ID
            Case eServiceType.Email
                Return MAIL_SERVICE_ID
            Case eServiceType.SMS
                Return SMS_SERVICE_ID
            Case eServiceType.Printer
                Return PRINTER_SERVICE_ID
        End Select
    End Function

End Class
End Namespace
