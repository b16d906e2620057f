' Base for compilers that turn logic events and their notification treatments into firmware areas
' for SMS, e-mail, fax, printer and web. The constructor keeps the service list, event collection
' and trend event for subclasses. The public Compile methods return Nothing here and may be
' overridden. BuildSMSEventSection does the shared work: for each event state with an SMS
' treatment it rewrites the message through BuildExportedMessage, resolves the recipient with
' GetDestinationIndex, adds the text to StringsArea and emits a 6-byte record, then puts the
' record count in front. It also writes ExportedMessage back onto each treatment it uses.
Imports JALBERIO.Common.AddressBook
Imports JALBERIO.Common.Items
Imports JALBERIO.Common.Events
Imports JALBERIO.Common.Services
Imports JALBERIO.FX.Events
Imports JALBERIO.FX.Devices
Imports System.Text

Namespace JALBERIO.FX.Compilers

    Public MustInherit Class ServicesCompiler

#Region "Constant"

        ''' <summary>
        ''' This matches the 6-byte SMS event record built in BuildSMSEventSection.
        ''' </summary>
        Private Const DIM_SMS_EVENT_DESCRIPTION As Integer = 6
        ''' <summary>
        ''' Destination indexes from this value up stand for groups, and lower ones stand for
        ''' contacts.
        ''' </summary>
        Private Const GROUP_START_INDEX As Byte = &H80

        Protected Const DIM_EVENT_HEADER As Integer = 2
        Protected Const DIM_OFFSET_TO_STRING_AREA As Integer = 2

#End Region

#Region "Member Variables"

        Protected moServices As JALBERIO.FX.Devices.Services.Services
        Protected moEvents As JALBERIO.FX.Events.EventsCollection
        Protected moTrendEvent As JALBERIO.FX.Events.TrendEvent

#End Region

#Region "Constructor"

        Public Sub New(ByVal services As JALBERIO.FX.Devices.Services.Services, ByVal events As JALBERIO.FX.Events.EventsCollection, ByVal trendEvent As JALBERIO.FX.Events.TrendEvent)
            moServices = services
            moEvents = events
            moTrendEvent = trendEvent
        End Sub

#End Region

#Region "Compile Methods"

        Public Overridable Function CompileSmsArea(ByVal addBook As JALBERIO.FX.AddressBooks.AddressBook, ByVal tags As JALBERIO.FX.Events.NotificationTags) As JALBERIO.FX.SmsArea
            '//serve per essere sicuro che deve essere sempre compilata per alarme a seconda del tipo e del target
            Return Nothing
        End Function

        Public Overridable Function CompileSmsEventArea(ByVal addBook As JALBERIO.FX.AddressBooks.AddressBook, ByVal tags As JALBERIO.FX.Events.NotificationTags) As JALBERIO.FX.SmsEventArea
            Return Nothing
        End Function

        Public Overridable Function CompileMailEventArea(ByVal addBook As JALBERIO.FX.AddressBooks.AddressBook, ByVal tags As JALBERIO.FX.Events.NotificationTags) As JALBERIO.FX.EmailEventArea
            Return Nothing
        End Function

        Public Overridable Function CompileFaxEventArea(ByVal addBook As JALBERIO.FX.AddressBooks.AddressBook, ByVal tags As JALBERIO.FX.Events.NotificationTags) As JALBERIO.FX.FaxEventArea
            '//serve per essere sicuro che deve essere sempre compilata per alarme a seconda del tipo e del target
            Return Nothing
        End Function

        Public Overridable Function CompilePrinterEventArea(ByVal tags As JALBERIO.FX.Events.NotificationTags) As JALBERIO.FX.PrinterEventArea
            '//serve per essere sicuro che deve essere sempre compilata per alarme a seconda del tipo e del target
            Return Nothing
        End Function

        Public Overridable Function CompileWebEventArea(ByVal tags As JALBERIO.FX.Events.NotificationTags) As JALBERIO.FX.WebEventArea
            '//serve per essere sicuro che deve essere sempre compilata per alarme a seconda del tipo e del target
            Return Nothing
        End Function

        Protected Function BuildSMSEventSection(ByVal addBook As JALBERIO.FX.AddressBooks.AddressBook, ByVal tags As JALBERIO.FX.Events.NotificationTags) As Byte()
            Dim cdbSMSEvnetNumRaw(1) As Byte
            Dim cdbEventRaw As Byte() = Nothing
            Dim cdbSMSEventSectionRaw As Byte() = Nothing
            Dim cdbSMSEventOffsetRaw(1) As Byte
            Dim tmpCDBSMSEventSectionRaw As Byte()
            Dim exportedMsg As String
            ' Starting at 5 makes the first ReDim Preserve give 6 bytes, and each record adds 6
            ' more.
            Dim totalSize As Integer = 5
            Dim evnNum As Integer = 0
            Dim evnOffset As Integer = 0
            Dim sectionIndex As Integer = 0

            For Each evt As ILogicEvent In moEvents
                For Each evtState As LogicEventState In evt.States
                    If evtState.Treatments IsNot Nothing Then
                        Dim treat As JALBERIO.FX.Events.Notification = evtState.Treatments(eServiceType.SMS)
                        If treat IsNot Nothing Then
                            ' Record layout is event export index, state value, destination index,
                            ' a zero byte, then the two-byte string offset. Each byte field must
                            ' fit 0 to 255, or the implicit narrowing throws.
                            ReDim cdbEventRaw(5)
                            evnNum = evnNum + 1
                            cdbEventRaw(0) = CType(evt, BaseEvent).ExportIndex
                            cdbEventRaw(1) = CType(evtState, JALBERIO.Common.Types.IState).Value
                            cdbEventRaw(2) = Me.GetDestinationIndex(treat, addBook)

                            Dim eName As String = evt.Name & " - " & evtState.DisplayName
                            exportedMsg = BuildExportedMessage(eName, treat.Message, tags)
                            treat.ExportedMessage = exportedMsg

                            StringsArea.Add(exportedMsg)
                            ' The offset is read right after the message is added, so the record
                            ' carries StringsArea.Offset as it stands after that Add.
                            cdbSMSEventOffsetRaw = ExportManager.SwapBytes(BitConverter.GetBytes(Convert.ToUInt16(StringsArea.Offset)))
                            cdbSMSEventOffsetRaw.CopyTo(cdbEventRaw, 4)

                            evnOffset += (exportedMsg.Length + 1)

                            ReDim Preserve cdbSMSEventSectionRaw(totalSize)
                            cdbEventRaw.CopyTo(cdbSMSEventSectionRaw, sectionIndex)
                            sectionIndex += 6
                            totalSize += 6
                        End If
                    End If
                Next
            Next
            cdbSMSEvnetNumRaw = ExportManager.SwapBytes(BitConverter.GetBytes(Convert.ToUInt16(evnNum)))

            ' The result is a 2-byte count followed by the records, so two SMS treatments give 2 +
            ' 12 = 14 bytes. With none, cdbEventRaw stays Nothing and only the zero count is
            ' returned.
            ReDim tmpCDBSMSEventSectionRaw(2 + evnNum * 6 - 1)
            cdbSMSEvnetNumRaw.CopyTo(tmpCDBSMSEventSectionRaw, 0)
            If Not (cdbEventRaw Is Nothing) Then
                cdbSMSEventSectionRaw.CopyTo(tmpCDBSMSEventSectionRaw, 2)
            End If

            Return tmpCDBSMSEventSectionRaw
        End Function

        Protected Function GetDestinationIndex(ByVal oTreat As JALBERIO.FX.Events.Notification, ByVal addBook As JALBERIO.FX.AddressBooks.AddressBook) As Integer
            Dim retIndex As Integer
            Dim justDestination As Integer

            ' A group destination returns the group's Index plus &H80, so group indexes must stay
            ' below 128 to fit the record byte. A group that is not found leaves 0.
            If oTreat.DestinationGroup Then
                Dim oGroup As IGroup = addBook.GetGroup(oTreat.DestinationKey)
                If Not oGroup Is Nothing Then
                    justDestination = oGroup.Index + GROUP_START_INDEX
                    'return index
                    retIndex = justDestination
                Else
                End If
            Else
                ' Contacts are looked up only in the first group and numbered by counting just
                ' those with a property for the notification's service type. If A and C have one
                ' and B does not, targeting C returns 1, and a key not found returns 0.
                Dim oGroup As IGroup = addBook.Groups(0)
                For Each contact As JALBERIO.FX.AddressBooks.Contact In oGroup.Contacts
                    If Not contact.GetProperty(oTreat.ServiceType) Is Nothing Then
                        If contact.Key = oTreat.DestinationKey Then
                            retIndex = justDestination
                            Exit For
                        Else
                            justDestination = justDestination + 1
                        End If
                    End If
                Next
            End If
            Return retIndex
        End Function

        Protected Function BuildExportedMessage( _
                ByVal eventName As String, ByVal message As String, _
                ByVal tags As JALBERIO.FX.Events.NotificationTags) As String

            Dim strMsg As String = message
            Dim tagToolName As String
            Dim tagFwName As String

            ' Tags are applied in order, so text inserted by one tag can be matched by a later
            ' tag.
            For Each tag As JALBERIO.FX.Events.NotificationTag In tags
                tagToolName = tag.ToolName
                tagFwName = tag.FWName
                ' A tag with an FWName is swapped for that name, and a tag without one is replaced
                ' by the event name, given here as event name and state display name joined by a
                ' dash. ToolName must be non-empty, because String.Replace rejects an empty search
                ' string.
                If tagFwName <> "" Then
                    'vuol dire che eiste un tag replacer
                    If InStr(strMsg, tagToolName) > 0 Then
                        strMsg = strMsg.Replace(tagToolName, tagFwName)
                    End If
                Else
                    'trattiamo in maniera particolare il tag della notifica evento
                    strMsg = strMsg.Replace(tagToolName, eventName)
                End If
            Next
            Return strMsg
        End Function

#End Region

    End Class

End Namespace
