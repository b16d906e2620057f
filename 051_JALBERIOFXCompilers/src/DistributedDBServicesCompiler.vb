Imports JALBERIO.Common.Events
Imports JALBERIO.FX.Events
Imports JALBERIO.Common
Imports JALBERIO.Common.Services
Imports JALBERIO.Common.Types
Imports JALBERIO.FX.AddressBooks
Namespace JALBERIO.FX.Compilers
    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' Services Compiler performs the compilation of CDB Service Areas on Distributed 
    ''' Systems.
    ''' </summary>
    ''' --------------------------------------------------------------------------------
    Public Class DistributedDBServicesCompiler
        Inherits ServicesCompiler

        '-------------------------------------------------------------------------------
        ' Private Constants
        '-------------------------------------------------------------------------------
        Private Const DIM_WEB_EVENT_DESCRIPTION As Integer = 4
        Private Const DIM_MIL_EVENT_DESCRIPTION As Integer = 6
        Private Const DIM_PRINT_EVENT_DESCRIPTION As Integer = 4
        Private Const DIM_FAX_EVENT_DESCRIPTION As Integer = 6
        Private Const SMS_AREA_IDX As Integer = 36
        Private Const FAX_AREA_IDX As Integer = 37
        Private Const WEB_AREA_IDX As Integer = 31
        Private Const MAIL_AREA_IDX As Integer = 38
        Private Const PRINT_AREA_IDX As Integer = 39

        ' Descriptions
        Private Const SMS_AREA_DESC As String = "Sms Event Area"
        Private Const FAX_AREA_DESC As String = "Fax Event Area"
        Private Const WEB_AREA_DESC As String = "Web Event Area"
        Private Const MAIL_AREA_DESC As String = "Mail Event Area"
        Private Const PRINT_AREA_DESC As String = "Printer Event Area"

        '-------------------------------------------------------------------------------

        Private Const FIRST_INDEX As Integer = 0


        ' Methods
        ''' --------------------------------------------------------------------------------
        ''' <summary>
        ''' Constructor of the ServicesCompiler Class. 
        ''' </summary>
        ''' <param name="services">Device's Services Collection.</param>
        ''' <param name="events">Device's Events Collection.</param>
        ''' <param name="trendEvent">Device's Trend Event which buffers every trend .</param>
        ''' --------------------------------------------------------------------------------
        Public Sub New(ByVal services As FX.Devices.Services.Services, ByVal events As EventsCollection, ByVal trendEvent As TrendEvent)
            MyBase.New(services, events, trendEvent)
        End Sub

        ''' <summary>
        ''' The SMS section is built by BuildSMSEventSection. Its first two bytes become the
        ''' destination table, and the message table is copied from index 2 onward.
        ''' </summary>
        Public Overrides Function CompileSmsEventArea(ByVal addBook As AddressBook, ByVal tags As NotificationTags) As SmsEventArea
            ' 1] Declare and set values
            ' One block per event.
            Dim destinationTable() As Byte
            Dim messageTable() As Byte
            Dim destination() As Byte = New Byte(1) {}
            ' SMS Event Area
            Dim smsEventsArea As SmsEventArea = New SmsEventArea(SMS_AREA_IDX, SMS_AREA_DESC)
            messageTable = BuildSMSEventSection(addBook, tags)
            ' Array.Copy throws if the built section has fewer than two bytes, so that section
            ' must always begin with its two-byte header.
            System.Array.Copy(messageTable, FIRST_INDEX, destination, FIRST_INDEX, destination.Length)

            ' A section of exactly two bytes carries no message bytes, so no area is produced and
            ' the caller gets Nothing.
            If destination.Length = messageTable.Length Then
                ' No event has been configured
                ' 2] Return NULL
                Return Nothing
            End If

            ' ReDim takes an upper bound, so this array holds messageTable.Length - 2 bytes.
            ReDim destinationTable(messageTable.Length - destination.Length - 1)
            System.Array.Copy(messageTable, 2, destinationTable, FIRST_INDEX, messageTable.Length - destination.Length)

            ' HEADER TABLE
            smsEventsArea = New SmsEventArea(SMS_AREA_IDX, SMS_AREA_DESC)
            ' Event Header Table
            ' Destination Table
            Dim sTable As CDBSmsEventTable = New CDBSmsEventTable(destination, CDBTable.VARIABLE_LENGTH, _
                                                                   "", eCDBSmsEventTable.SmsEventHeader)
            smsEventsArea.AddTable(sTable)

            ' DESCRIPTION TABLES
            sTable = New CDBSmsEventTable(destinationTable, CDBTable.VARIABLE_LENGTH, "", eCDBSmsEventTable.SmsEventDescriptors)
            smsEventsArea.AddTable(sTable)

            ' 3] Return 
            Return smsEventsArea
        End Function

        ''' <summary>
        ''' Builds one 6-byte descriptor for each event state that has a Mail treatment, taken in
        ''' event order and then state order, plus a two-byte count of them. Returns Nothing when no
        ''' state has a Mail treatment.
        ''' </summary>
        Public Overrides Function CompileMailEventArea(ByVal addBook As AddressBook, ByVal tags As NotificationTags) As EmailEventArea
            ' 1] Declare and set some values
            ' HEADER STRUCTURE
            Dim mareaNoOfDest() As Byte = {0, 0}
            ' DESCRIPTION STRUCTURE
            Dim totalMessagesTable() As Byte = Nothing
            ' This count is written as an unsigned 16-bit value, in the byte order produced by
            ' ExportManager.SwapBytes, and forms the whole destination table.
            Dim miNoOfMessages As Integer = 0
            Dim miMsgTableRunIndex As Integer = 0
            Dim miMsgCount As Integer = 0
            Dim mMessageDescriptor(5) As Byte
            Dim msMessageIndex(1) As Byte
            Dim item As LogicEventState
            Dim itemInState As Notification
            Dim devEvent As ILogicEvent

            '///////////////////////////////////////////////////////////////////////
            ' Calculate all treatments and write the EXPORT event area
            For Each devEvent In moEvents
                For Each item In devEvent.States
                    If Not item.Treatments Is Nothing Then
                        itemInState = item.Treatments(eServiceType.Email)
                        If Not itemInState Is Nothing Then
                            miNoOfMessages = miNoOfMessages + 1
                            ' CByte throws OverflowException if ExportIndex or the state value is
                            ' outside 0 to 255.
                            mMessageDescriptor(0) = CByte(CType(devEvent, BaseEvent).ExportIndex)          ' message9 event index
                            mMessageDescriptor(1) = CByte(CType(item, IState).Value)                        ' message8 state value
                            mMessageDescriptor(2) = CByte(GetDestinationIndex(itemInState, addBook))       ' message7 destination index
                            mMessageDescriptor(3) = 0

                            ' The exported text is stored back on the notification and also added
                            ' to the strings area.
                            Dim strCDBHeader As String = devEvent.Name & " - " & item.DisplayName
                            Dim strExpMessage As String = BuildExportedMessage(strCDBHeader, itemInState.Message, tags)
                            itemInState.ExportedMessage = strExpMessage
                            StringsArea.Add(strExpMessage)

                            ' Offset is read after the message has been added, so it reflects the
                            ' strings area with this message in it. Convert.ToUInt16 throws
                            ' OverflowException once the offset passes 65535.
                            Dim maxOff As Integer = StringsArea.Offset
                            msMessageIndex = ExportManager.SwapBytes(BitConverter.GetBytes(Convert.ToUInt16(maxOff)))
                            ' The offset takes bytes 4 and 5 of the descriptor. Byte 3 is
                            ' always 0.
                            msMessageIndex.CopyTo(mMessageDescriptor, 4)    ' message0
                            miMsgTableRunIndex = miMsgTableRunIndex + 6
                            ' The table grows by exactly one descriptor per message. After three
                            ' messages it is 18 bytes, and miMsgCount, the next write position, is
                            ' 18.
                            ReDim Preserve totalMessagesTable(miMsgTableRunIndex - 1)
                            mMessageDescriptor.CopyTo(totalMessagesTable, miMsgCount)
                            miMsgCount = miMsgCount + 6
                        End If
                    End If
                Next
            Next

            '///////////////////////////////////////////////////////////////////////
            ' Calculate the Email Event Area table lengths

            mareaNoOfDest = ExportManager.SwapBytes(BitConverter.GetBytes(Convert.ToUInt16(miNoOfMessages)))

            '///////////////////////////////////////////////////////////////////////
            ' Create the email event area object and return to the calling method.

            If Not (totalMessagesTable Is Nothing) Then
                ' 1] create the header area
                Dim mcdbEventArea As EmailEventArea = New EmailEventArea(MAIL_AREA_IDX, MAIL_AREA_DESC)

                ' 2] create the header table
                Dim mcdbTable As CDBEmailEventTable = New CDBEmailEventTable(mareaNoOfDest, CDBTable.VARIABLE_LENGTH, _
                                                                             "", eCDBEmailEventTable.EmailEventHeader)
                mcdbEventArea.AddTable(mcdbTable)

                ' 3] create the Description area
                mcdbTable = New CDBEmailEventTable(totalMessagesTable, CDBTable.VARIABLE_LENGTH, "", eCDBEmailEventTable.EmailEventDescriptors)
                mcdbEventArea.AddTable(mcdbTable)

                CompileMailEventArea = mcdbEventArea
            Else
                CompileMailEventArea = Nothing
            End If
        End Function

        ''' <summary>
        ''' Uses the same scheme as the mail area: one 6-byte descriptor per state with a Fax
        ''' treatment, and Nothing when there is none.
        ''' </summary>
        Public Overrides Function CompileFaxEventArea(ByVal addBook As AddressBook, ByVal tags As NotificationTags) As FaxEventArea
            ' 1] Declare 
            ' HEADER
            Dim fareaNoOfDest() As Byte = {0, 0}
            ' DESCRIPTION STRUCTURE
            Dim totalMessagesTable() As Byte = Nothing
            Dim miNoOfMessages As Integer = 0
            ' The length starts at 0 and grows by 6, and one less is used as the ReDim upper
            ' bound. So n messages give a table of exactly 6n bytes; for example, two
            ' messages give 12 bytes.
            Dim miCalcTableLen As Integer = 0
            Dim miMsgCount As Integer = 0
            Dim mMessageDescriptor(5) As Byte
            Dim msMessageIndex(1) As Byte
            Dim item As LogicEventState
            Dim itemInState As Notification
            Dim devEvent As ILogicEvent

            ' 4] get all treatments and write the export event area
            For Each devEvent In moEvents
                For Each item In devEvent.States
                    If Not item.Treatments Is Nothing Then
                        itemInState = item.Treatments(eServiceType.Fax)
                        If Not itemInState Is Nothing Then
                            miNoOfMessages = miNoOfMessages + 1
                            mMessageDescriptor(0) = CByte(CType(devEvent, BaseEvent).ExportIndex)          ' message9 event index
                            mMessageDescriptor(1) = CByte(CType(item, IState).Value)                        ' message8 state value
                            mMessageDescriptor(2) = CByte(GetDestinationIndex(itemInState, addBook))       ' message7 destination index
                            Dim strCDBHeader As String = devEvent.Name & " - " & item.DisplayName
                            Dim strExpMessage As String = BuildExportedMessage(strCDBHeader, itemInState.Message, tags)
                            itemInState.ExportedMessage = strExpMessage
                            StringsArea.Add(strExpMessage)

                            Dim maxOff As Integer = StringsArea.Offset
                            miCalcTableLen = miCalcTableLen + 6
                            msMessageIndex = ExportManager.SwapBytes(BitConverter.GetBytes(Convert.ToUInt16(maxOff)))
                            ' Byte 3 of the fax descriptor is never written and stays 0, and the
                            ' offset goes to bytes 4 and 5.
                            msMessageIndex.CopyTo(mMessageDescriptor, 4)    ' message0
                            ReDim Preserve totalMessagesTable(miCalcTableLen - 1)
                            mMessageDescriptor.CopyTo(totalMessagesTable, miMsgCount)
                            miMsgCount = miMsgCount + 6
                        End If
                    End If
                Next
            Next

            '///////////////////////////////////////////////////////////////////////
            ' Calculate the Fax Event Area table lengths
            If Not (totalMessagesTable Is Nothing) Then
                ' Create the fax event area object and return to the calling method.
                Dim FaxEventsArea As FaxEventArea = New FaxEventArea(FAX_AREA_IDX, FAX_AREA_DESC)
                ' The count header is built only when at least one fax message exists.
                fareaNoOfDest = ExportManager.SwapBytes(BitConverter.GetBytes(Convert.ToUInt16(miNoOfMessages)))
                Dim cdbFaxTable As CDBFaxEventTable = New CDBFaxEventTable(fareaNoOfDest, CDBTable.VARIABLE_LENGTH, _
                                                                           "", eCDBFaxEventTable.FaxEventHeader)
                FaxEventsArea.AddTable(cdbFaxTable)
                cdbFaxTable = New CDBFaxEventTable(totalMessagesTable, CDBTable.VARIABLE_LENGTH, "", eCDBFaxEventTable.FaxEventDescriptors)
                FaxEventsArea.AddTable(cdbFaxTable)
                Return FaxEventsArea
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Builds one 4-byte descriptor (event index, state value, offset) for every state of every
        ''' event sent to the UI. The strings area receives the event name and state display name
        ''' rather than a built message.
        ''' </summary>
        Public Overrides Function CompileWebEventArea(ByVal tags As NotificationTags) As WebEventArea
            ' 1] Declare and initialize necesary variables
            Dim wareaNoOfDest() As Byte = {0, 0}
            Dim totalMessagesTable() As Byte = Nothing
            Dim miNoOfMessages As Integer = 0
            Dim miCalcTableLen As Integer = 0
            Dim miMsgCount As Integer = 0
            Dim mMessageDescriptor(3) As Byte
            Dim mMessageIndex(1) As Byte
            Dim WebEventsArea As WebEventArea
            Dim devEvent As ILogicEvent
            Dim logicEvent As LogicEventState

            ' 2] Calculate all treatments and write the EXPORT web area
            For Each devEvent In moEvents
                ' Only events with SendUI set appear here, and each of their states gets a
                ' descriptor whether or not it has treatments.
                If devEvent.SendUI Then
                    For Each logicEvent In devEvent.States
                        miNoOfMessages = miNoOfMessages + 1
                        mMessageDescriptor(0) = CByte(CType(devEvent, BaseEvent).ExportIndex)     ' message1
                        mMessageDescriptor(1) = CByte(CType(logicEvent, IState).Value)             ' message0

                        ' The display of the web area is done in this way.
                        Dim eventName As String = CType(devEvent, IEvent).Name & " - " & logicEvent.DisplayName
                        StringsArea.Add(eventName)
                        ' Convert.ToUInt16 throws OverflowException once the offset passes 65535.
                        Dim maxOff As Integer = StringsArea.Offset
                        miCalcTableLen = miCalcTableLen + 4
                        mMessageIndex = ExportManager.SwapBytes(BitConverter.GetBytes(Convert.ToUInt16(maxOff)))
                        mMessageIndex.CopyTo(mMessageDescriptor, 2)
                        ' The table is exactly 4n bytes; for example, three states use indices 0
                        ' to 11.
                        ReDim Preserve totalMessagesTable(miCalcTableLen - 1)
                        mMessageDescriptor.CopyTo(totalMessagesTable, miMsgCount)
                        miMsgCount = miMsgCount + 4
                    Next
                End If
            Next

            ' 5] Calculate the Web Event Area table lengths
            wareaNoOfDest = ExportManager.SwapBytes(BitConverter.GetBytes(Convert.ToUInt16(miNoOfMessages)))
            If Not totalMessagesTable Is Nothing Then
                ' 6]Create the Web event area object and return to the calling method.
                WebEventsArea = New WebEventArea(WEB_AREA_IDX, WEB_AREA_DESC)
                Dim cdbWebTable As CDBWebEventTable = New CDBWebEventTable(wareaNoOfDest, CDBTable.VARIABLE_LENGTH, _
                                                                           "", eCDBWebEventTable.WebEventHeader)
                WebEventsArea.AddTable(cdbWebTable)
                ' 7]Bring the description tables and add to the Web event area
                cdbWebTable = New CDBWebEventTable(totalMessagesTable, CDBTable.VARIABLE_LENGTH, "", eCDBWebEventTable.WebEventDescriptors)
                WebEventsArea.AddTable(cdbWebTable)
            Else
                Return Nothing
            End If

            Return WebEventsArea
        End Function

        ''' <summary>
        ''' Builds one 4-byte descriptor (event index, state value, offset) per state with a Printer
        ''' treatment. No destination index is written for this service, and Nothing is returned
        ''' when there are no printer messages.
        ''' </summary>
        Public Overrides Function CompilePrinterEventArea(ByVal tags As NotificationTags) As PrinterEventArea
            ' 1] Declare 
            ' HEADER
            Dim parea_No_Of_Dest() As Byte = {0, 0}
            Dim totalMessagesTable() As Byte = Nothing
            Dim miCalcTableLen As Integer = 0
            Dim miCalculatedMessageLenght As Integer = 0
            Dim miMsgCount As Integer = 0
            ' {Event Index, State Value, Message Offset}
            Dim mMessageDescriptor(3) As Byte
            Dim msMessageIndex(1) As Byte

            Dim item As LogicEventState
            Dim itemInState As Notification
            Dim devEvent As ILogicEvent

            ' 4] get all treatments and write the EXPORT event area
            For Each devEvent In moEvents
                For Each item In devEvent.States
                    If Not item.Treatments Is Nothing Then
                        itemInState = item.Treatments(eServiceType.Printer)
                        If Not itemInState Is Nothing Then
                            miCalculatedMessageLenght = miCalculatedMessageLenght + 1
                            mMessageDescriptor(0) = CByte(CType(devEvent, BaseEvent).ExportIndex)          ' message9 event index
                            mMessageDescriptor(1) = CByte(CType(item, IState).Value)                        ' message8 state value

                            Dim strCDBHeader As String = devEvent.Name & " - " & item.DisplayName
                            Dim strExpMessage As String = BuildExportedMessage(strCDBHeader, itemInState.Message, tags)
                            itemInState.ExportedMessage = strExpMessage
                            StringsArea.Add(strExpMessage)

                            Dim maxOff As Integer = StringsArea.Offset
                            miCalcTableLen = miCalcTableLen + 4
                            msMessageIndex = ExportManager.SwapBytes(BitConverter.GetBytes(Convert.ToUInt16(maxOff)))
                            msMessageIndex.CopyTo(mMessageDescriptor, 2)    ' message0
                            ' miCalcTableLen already equals the new size, so one less is used as
                            ' the upper bound. So n messages give exactly 4n bytes;
                            ' for example, two messages give 8 bytes.
                            ReDim Preserve totalMessagesTable(miCalcTableLen - 1)
                            mMessageDescriptor.CopyTo(totalMessagesTable, miMsgCount)
                            miMsgCount = miMsgCount + 4
                        End If
                    End If
                Next
            Next


            ' 5] Calculate the Event Area table lengths
            parea_No_Of_Dest = ExportManager.SwapBytes(BitConverter.GetBytes(Convert.ToUInt16(miCalculatedMessageLenght)))

            If Not totalMessagesTable Is Nothing Then
                ' 6] Create the Event area object and return to the calling method.
                Dim cdbEventArea As PrinterEventArea = New PrinterEventArea(PRINT_AREA_IDX, PRINT_AREA_DESC)

                ' 7] Build the header tables and add to the Event area    
                Dim cdbTable As CDBPrinterEventTable = New CDBPrinterEventTable(parea_No_Of_Dest, CDBTable.VARIABLE_LENGTH, _
                                                                               "", eCDBPrinterEventTable.WebEventHeader)
                cdbEventArea.AddTable(cdbTable)

                ' 8] Bring the description tables and add to the Event area
                cdbTable = New CDBPrinterEventTable(totalMessagesTable, CDBTable.VARIABLE_LENGTH, "", eCDBPrinterEventTable.WebEventDescriptors)
                cdbEventArea.AddTable(cdbTable)

                CompilePrinterEventArea = cdbEventArea
            Else
                CompilePrinterEventArea = Nothing
            End If
        End Function

    End Class
End Namespace
