' Compiles the SMS notification settings into an SmsArea with ID 69. The area holds a small
' header, a table of 4-byte section descriptors, then the in/out resource section, the outgoing
' event section, an optional string section and a trailing table of phone descriptors.
' CompileSmsArea drives the private builders and writes each section's type code and running byte
' offset into the descriptor table. The outgoing event builder stores each composed message in the
' treatment's ExportedMessage, and the string builder reads those values back, so the outgoing
' section has to be built first. Both builders walk the events and then the trend event's states
' in the same order, which keeps the message offsets aligned with the string positions.
Imports JALBERIO.FX
Imports JALBERIO.Common.AddressBook
Imports JALBERIO.Common.Events
Imports JALBERIO.Common.Services
Imports JALBERIO.FX.Devices
Imports JALBERIO.FX.Events
Imports JALBERIO.FX.AddressBooks

Namespace JALBERIO.FX.Compilers
    ''' <summary>
    ''' Multi-byte offsets and counts written here are UInt16 values from BitConverter passed
    ''' through ExportManager.SwapBytes, and Convert.ToUInt16 throws OverflowException for any value
    ''' above 65535.
    ''' </summary>
    Public Class IntermediateDBServicesCompiler
        Inherits ServicesCompiler

        ' *************************************************************************************
        ' *  Class Constants
        ' *************************************************************************************

        Private Const FX06_SMS_AREA_ID As Integer = 69
        Private Const SMS_DESCRIPTION As String = "Sms Area"
        ''' <summary>
        ''' Size of the area header table; only byte 0, the section count, is written, so byte 1
        ''' stays zero.
        ''' </summary>
        Private Const DIM_SMS_HEADER As Integer = 2
        ''' <summary>
        ''' Fixed size of the in/out resource section: one unwritten byte, the retry byte, the phone
        ''' count, the resource string length and two 2-byte string offsets.
        ''' </summary>
        Private Const DIM_RESOURCE_SECTION As Integer = 8
        Private Const DIM_OFFSET_TO_RESOURCE_STRING As Integer = 2
        Private Const DIM_OFFSET_TO_PHONE_BOOK As Integer = 2
        Private Const DIM_STRING_TERMINATOR As Integer = 1
        Private Const DIM_SMS_OUT_EVENT_HEADER As Integer = 2
        ''' <summary>
        ''' Each outgoing event descriptor holds the event index, state value and destination index,
        ''' then an unwritten byte, then a 2-byte message offset at bytes 4-5.
        ''' </summary>
        Private Const DIM_SMS_OUT_EVENT_DESCRIPTION As Integer = 6
        Private Const DIM_SMS_SECTION_DESCRIPTION As Integer = 4
        Private Const DIM_SMS_SECTION_OFFSET As Integer = 2
        ''' <summary>
        ''' Phone descriptor layout: group index, password byte, in flags and out flags, then a
        ''' 16-byte number at byte 4 and a 16-byte contact name at byte 20, so 4 + 16 + 16 = 36.
        ''' </summary>
        Private Const DIM_PHONE_NUMBER_DESCRIPTOR As Integer = 36
        Private Const DIM_TELEPHONE_NUMBER As Integer = 16
        Private Const DIM_CONTACT_NAME As Integer = 16
        Private Const PASSWORD_ID_RELATED As Byte = &HFF
        Private Const IN_FLAGS As Byte = &H0
        Private Const OUT_FLAGS As Byte = &H0
        Private Const SMS_STRING_AREA_SECTION As Byte = &H0
        Private Const SMS_INCOMING_EVENT_AREA_SECTION As Byte = &H1
        Private Const SMS_OUTGOING_EVENT_AREA_SECTION As Byte = &H2
        Private Const SMS_IN_OUT_RESOURCE_SECTION As Byte = &H3


#Region " Constructor "

        ' ******************************************************************************************************
        ' *
        ' *   IntermediateDB Services Compiler constructor
        ' *
        ' ******************************************************************************************************
        Public Sub New(ByVal services As Services.Services, ByVal events As EventsCollection, ByVal trendEvent As TrendEvent)
            MyBase.New(services, events, trendEvent)
        End Sub

#End Region

#Region " Public Functions "

        ' *************************************************************************************************
        ' *
        ' *   ExportSyle Sms Area Compilation
        ' *
        ' *   Modifications:
        ' *      
        ' *
        ' *************************************************************************************************
        Public Overrides Function CompileSmsArea(ByVal addBook As AddressBook, ByVal eventTags As NotificationTags) As SmsArea
            Dim baSectionArray(DIM_SMS_HEADER - 1) As Byte
            Dim baSectionHeader() As Byte
            Dim baSection(DIM_SMS_SECTION_DESCRIPTION - 1) As Byte
            Dim baSectionTable() As Byte
            Dim iSectionStartingOffset, iSectionOffsetCounter As Integer
            Dim iAccOffsetCounter As Integer
            Dim oSmsService As SmsService = moServices.Item(eServiceType.SMS)

            ' Create new sms area
            Dim oSmsArea As New SmsArea(FX06_SMS_AREA_ID, SMS_DESCRIPTION)

            ' Compile Sections
            Dim oInOutResTable As CDBSmsTable = pBuildInOutResSection(oSmsService, addBook.NumberOfPhoneNumbers)
            ' The in/out resource and outgoing event sections are always counted, while the string
            ' section is counted only when at least one SMS treatment exists, so the count is 2 or
            ' 3.
            iSectionOffsetCounter += 1
            Dim oOutEventTable As CDBSmsTable = pBuildOutgoingEventSection(addBook, eventTags)
            iSectionOffsetCounter += 1
            ' Must run after pBuildOutgoingEventSection, which fills in the ExportedMessage values
            ' this builder reads.
            Dim oStringsTable As CDBSmsTable = pBuildSmsStringSection()
            If Not oStringsTable Is Nothing Then
                iSectionOffsetCounter += 1
            End If

            baSectionArray(0) = CByte(iSectionOffsetCounter)
            ' Four bytes per descriptor: type code at byte 0, byte 1 zero, offset at bytes 2-3.
            ' With three sections this table is 12 bytes.
            baSectionTable = New Byte(4 * iSectionOffsetCounter - 1) {}
            oSmsArea.AddTable(New CDBSmsTable(baSectionArray, -1, String.Empty, eCDBSmsTable.SmsHeader))
            oSmsArea.AddTable(New CDBSmsTable(baSectionTable, -1, String.Empty, eCDBSmsTable.SmsDescriptors))

            ' In/Out Resources Section
            iSectionStartingOffset = DIM_SMS_HEADER + 4 * iSectionOffsetCounter
            ' Sections start right after the header and the descriptor table. With three sections
            ' that is 2 + 4*3 = 14. The in/out section then takes 8 bytes, so the outgoing section
            ' starts at 22, and with two event descriptors (2 + 2*6 = 14 bytes) the strings start
            ' at 36.
            baSection(0) = SMS_IN_OUT_RESOURCE_SECTION
            baSectionHeader = ExportManager.SwapBytes(BitConverter.GetBytes(Convert.ToUInt16(iSectionStartingOffset)))
            baSectionHeader.CopyTo(baSection, DIM_SMS_SECTION_OFFSET)
            ' iAccOffsetCounter advances by 4 per section, so descriptors are stored in build
            ' order (in/out, outgoing, strings), not in type-code order.
            baSection.CopyTo(baSectionTable, iAccOffsetCounter)
            iAccOffsetCounter += DIM_SMS_SECTION_DESCRIPTION

            ' Incrementing offset for next section
            iSectionStartingOffset = iSectionStartingOffset + oInOutResTable.Area.Length
            oSmsArea.AddTable(oInOutResTable)

            ' Outgoing Events Section
            baSection(0) = SMS_OUTGOING_EVENT_AREA_SECTION
            baSectionHeader = ExportManager.SwapBytes(BitConverter.GetBytes(Convert.ToUInt16(iSectionStartingOffset)))
            baSectionHeader.CopyTo(baSection, DIM_SMS_SECTION_OFFSET)
            baSection.CopyTo(baSectionTable, iAccOffsetCounter)
            iAccOffsetCounter += DIM_SMS_SECTION_DESCRIPTION

            ' Incrementing offset for next section
            iSectionStartingOffset = iSectionStartingOffset + oOutEventTable.Area.Length
            oSmsArea.AddTable(oOutEventTable)

            'String Section
            If Not oStringsTable Is Nothing Then
                baSection(0) = SMS_STRING_AREA_SECTION
                baSectionHeader = ExportManager.SwapBytes(BitConverter.GetBytes(Convert.ToUInt16(iSectionStartingOffset)))
                baSectionHeader.CopyTo(baSection, DIM_SMS_SECTION_OFFSET)
                baSection.CopyTo(baSectionTable, iAccOffsetCounter)
                iAccOffsetCounter += DIM_SMS_SECTION_DESCRIPTION

                ' Incrementing offset for next section
                iSectionStartingOffset = iSectionStartingOffset + oStringsTable.Area.Length
                oSmsArea.AddTable(oStringsTable)
            End If

            ' Compile Sms dynamic information
            oSmsArea.AddTable(pBuildSmsVariableInfo(oSmsService, addBook))

            ' Tables sit in the area in the order header, descriptors, in/out, outgoing, strings,
            ' variable info. The variable info table gets no descriptor entry.
            Return oSmsArea
        End Function


#End Region

#Region " Private Functions "

        ' *************************************************************************************************
        ' *
        ' *   Builds the Sms-In/Out Resorces Section
        ' *
        ' *   Modifications:
        ' *      
        ' *
        ' *************************************************************************************************
        Private Function pBuildInOutResSection(ByVal oSmsService As SmsService, ByVal NumOfPhoneNums As Integer) As CDBSmsTable
            ' Builds the fixed 8-byte resource section. Its two string offsets point into the
            ' layout from pBuildSmsVariableInfo, where the location value fills
            ' Location.Type.Length + 1 bytes from offset 0 and the phone descriptors follow.
            Dim baInOutResArea(DIM_RESOURCE_SECTION - 1) As Byte
            Dim baBaudRate() As Byte = New Byte(1) {}
            Dim baStringOffset(1) As Byte
            Dim iStringOffset As Integer
            Dim bTemp As Byte
            ' Integer division truncates, so a RetryInterval of 62 gives 12.
            Dim bRetryInterval As Byte = CByte(oSmsService.RetryInterval.GetValue(Of Long)() \ 5)
            Dim bNumOfRetries As Byte = oSmsService.NumberOfRetries.GetValue(Of Byte)()

            ' The interval quotient needs to fit in 5 bits (0-31) and the retry count in 3 bits
            ' (0-7). For example, an interval of 60 with 3 retries gives (12 << 3) Or 3 = 99.
            bTemp = CByte((bRetryInterval << 3) Or bNumOfRetries) '5 MSB bits represents retry interval, 3 LSB bits represents num of retries


            baInOutResArea(1) = bTemp
            ' CByte throws OverflowException when there are more than 255 phone numbers.
            baInOutResArea(2) = CByte(NumOfPhoneNums)

            ' First Resource:  Phone/Module resource Area
            Dim iResStringLen As Integer = oSmsService.Location.Type.Length + 1
            ' Length plus one for the string terminator, so a 6-character type gives 7.
            baInOutResArea(3) = CByte(iResStringLen)

            ' iStringOffset is still 0 here, so the first resource points at the start of the
            ' variable info data.
            baStringOffset = ExportManager.SwapBytes(BitConverter.GetBytes(Convert.ToUInt16(iStringOffset)))
            baStringOffset.CopyTo(baInOutResArea, 4)
            iStringOffset = iStringOffset + iResStringLen

            ' Second Resource:  Phone Number of cell phone
            baStringOffset = ExportManager.SwapBytes(BitConverter.GetBytes(Convert.ToUInt16(iStringOffset)))
            ' The second offset equals the first string's stored length (7 in the example above),
            ' which is where pBuildSmsVariableInfo writes the first phone descriptor.
            baStringOffset.CopyTo(baInOutResArea, 6)

            Return New CDBSmsTable(baInOutResArea, -1, String.Empty, eCDBSmsTable.SmsInOutResourceSection)

        End Function
        ' *************************************************************************************************
        ' *
        ' *   Builds the Sms-Out Event Section
        ' *
        ' *   Modifications:
        ' *      
        ' *
        ' *************************************************************************************************
        Private Function pBuildOutgoingEventSection(ByVal addBook As AddressBook, ByVal eventTags As NotificationTags) As CDBSmsTable
            ' Emits one 6-byte descriptor for every event state, and every trend event state, that
            ' has an SMS treatment. It composes each message, records it on the treatment and
            ' assigns its offset within the string section.
            Dim baOutEventTemplate() As Byte
            Dim baOutEventDescriptior() As Byte = Nothing
            Dim baDescriptorHeader(DIM_SMS_OUT_EVENT_HEADER - 1) As Byte
            Dim baTempDescriptorContainer() As Byte = Nothing
            Dim baEventTitleOffset(1) As Byte
            Dim sEventName As String
            Dim sCompleteMessage As String
            Dim iNumOfEventSlots As Integer = 0
            Dim iEventStringOffset As Integer = 0
            Dim iEventTempStrOffsetCtr As Integer = 0
            ' Starts at 5 so the first ReDim Preserve gives a 6-byte container (upper bound 5).
            ' Each later descriptor raises the bound by 6, keeping the container exactly 6 * slots
            ' bytes.
            Dim iDescriptorOffset As Integer = 5
            Dim oSmsTreat As Notification
            Dim oEvent As ILogicEvent
            Dim oEventState As LogicEventState
            Dim oSmsTrendEventState As TrendEventState

            ' States without an SMS treatment produce no descriptor and do not move any offset.
            For Each oEvent In moEvents
                For Each oEventState In oEvent.States
                    'Do we have a defined treatment for the current state????
                    If Not oEventState.Treatments Is Nothing Then
                        oSmsTreat = oEventState.Treatments.Item(eServiceType.SMS)
                        If Not oSmsTreat Is Nothing Then
                            baOutEventDescriptior = New Byte(DIM_SMS_OUT_EVENT_DESCRIPTION - 1) {}
                            iNumOfEventSlots += 1

                            ' CType throws InvalidCastException if the event is not a BaseEvent,
                            ' and CByte throws if the export index or state value is above 255.
                            baOutEventDescriptior(0) = CByte(CType(oEvent, BaseEvent).ExportIndex)
                            baOutEventDescriptior(1) = CByte(oEventState.Value)
                            baOutEventDescriptior(2) = GetDestinationIndex(oSmsTreat, addBook)

                            'Create new message for telephony
                            sEventName = oEvent.Name & " - " & oEventState.DisplayName
                            ' The composed message is stored on the treatment so that
                            ' pBuildSmsStringSection later writes exactly this text.
                            sCompleteMessage = BuildExportedMessage(sEventName, oSmsTreat.Message, eventTags)
                            oSmsTreat.ExportedMessage = sCompleteMessage

                            ' The first message offset is 0, and each message advances it by its
                            ' length plus one terminator byte. Messages of 10 and 4 characters get
                            ' offsets 0 and 11, and the next one gets 16.
                            baEventTitleOffset = ExportManager.SwapBytes(BitConverter.GetBytes(Convert.ToUInt16(iEventStringOffset)))
                            baEventTitleOffset.CopyTo(baOutEventDescriptior, 4) 'Populates baOutEventDescriptor with event message offset

                            'Calculating next offset
                            iEventStringOffset += sCompleteMessage.Length + DIM_STRING_TERMINATOR

                            'get the next descriptor position in the container
                            ReDim Preserve baTempDescriptorContainer(iDescriptorOffset)
                            ' Descriptors are packed back to back at 0, 6, 12 and so on.
                            baOutEventDescriptior.CopyTo(baTempDescriptorContainer, iEventTempStrOffsetCtr)

                            'Incrementing offset counters
                            iEventTempStrOffsetCtr += DIM_SMS_OUT_EVENT_DESCRIPTION
                            iDescriptorOffset += DIM_SMS_OUT_EVENT_DESCRIPTION

                        End If
                    End If
                Next
            Next

            ''Now testing the trend's events
            If Not moTrendEvent Is Nothing Then
                For Each oSmsTrendEventState In moTrendEvent.States
                    If Not oSmsTrendEventState.Treatments Is Nothing Then
                        ''Does this event has an SMS treatment
                        oSmsTreat = oSmsTrendEventState.Treatments.Item(eServiceType.SMS)
                        If Not oSmsTreat Is Nothing Then
                            baOutEventDescriptior = New Byte(DIM_SMS_OUT_EVENT_DESCRIPTION - 1) {}
                            ' Trend states use the same layout, except that byte 0 is the trend
                            ' event's EventKey (Convert.ToByte throws outside 0-255) and the
                            ' message title is the state name alone.
                            iNumOfEventSlots += 1

                            'Filling up Descriptor array
                            baOutEventDescriptior(0) = Convert.ToByte(moTrendEvent.EventKey)
                            baOutEventDescriptior(1) = CByte(oSmsTrendEventState.Value)
                            baOutEventDescriptior(2) = GetDestinationIndex(oSmsTreat, addBook)

                            sEventName = oSmsTrendEventState.Name
                            sCompleteMessage = BuildExportedMessage(sEventName, oSmsTreat.Message, eventTags)
                            oSmsTreat.ExportedMessage = sCompleteMessage

                            'Get the event string offset
                            baEventTitleOffset = ExportManager.SwapBytes(BitConverter.GetBytes(Convert.ToUInt16(iEventStringOffset)))
                            baEventTitleOffset.CopyTo(baOutEventDescriptior, 4)

                            'Calculating next offset
                            iEventStringOffset += sCompleteMessage.Length + DIM_STRING_TERMINATOR

                            'get the next descriptor position in the container
                            ReDim Preserve baTempDescriptorContainer(iDescriptorOffset)
                            baOutEventDescriptior.CopyTo(baTempDescriptorContainer, iEventTempStrOffsetCtr)

                            'Incrementing offset counters
                            iEventTempStrOffsetCtr += DIM_SMS_OUT_EVENT_DESCRIPTION
                            iDescriptorOffset += DIM_SMS_OUT_EVENT_DESCRIPTION
                        End If
                    End If 'Treatments.Item(eServiceType.SMS)
                Next 'TrendEvents
            End If 'moTrendEvent

            ' String offset header
            baOutEventTemplate = New Byte(DIM_SMS_OUT_EVENT_HEADER + iNumOfEventSlots * DIM_SMS_OUT_EVENT_DESCRIPTION - 1) {}
            ' The section is 2 + 6 * slots bytes (14 for two slots), with the slot count in the
            ' 2-byte header.
            baDescriptorHeader = ExportManager.SwapBytes(BitConverter.GetBytes(Convert.ToUInt16(iNumOfEventSlots)))
            baDescriptorHeader.CopyTo(baOutEventTemplate, 0)

            ' Wrapping things up
            If Not baOutEventDescriptior Is Nothing Then
                ' Skipped when no state had an SMS treatment, because the container is still
                ' Nothing; the section is then just the header with a zero count.
                baTempDescriptorContainer.CopyTo(baOutEventTemplate, DIM_SMS_OUT_EVENT_HEADER)
            End If

            Return New CDBSmsTable(baOutEventTemplate, -1, String.Empty, eCDBSmsTable.SmsOutcomingEvent)
        End Function

        ' *************************************************************************************************
        ' *
        ' *   Builds the Sms Incoming Event Section
        ' *
        ' *   Modifications:
        ' *      
        ' *
        ' *************************************************************************************************
        Private Function pBuildIncomingEventSection() As CDBSmsTable
            Return Nothing
        End Function

        ' *************************************************************************************************
        ' *
        ' *   Builds the Sms-String Area Sectio
        ' *
        ' *   Modifications:
        ' *      
        ' *
        ' *************************************************************************************************
        Private Function pBuildSmsStringSection() As CDBSmsTable
            ' Concatenates every SMS treatment's ExportedMessage, each followed by one terminator
            ' byte. It uses the same order as pBuildOutgoingEventSection, so the offsets stored
            ' there point at the right text.
            Dim baOutSmsString() As Byte = Nothing
            Dim baSmsStringContainer() As Byte = Nothing
            Dim iSmsStringOffsetContainer As Integer
            Dim oSmsTreat As Notification
            Dim oEvent As ILogicEvent
            Dim oEventState As LogicEventState
            Dim sSmsTrendEventState As TrendEventState
            Dim sString As String = Nothing
            ' Starts at -1 so that, after adding Length + 1, it equals the container's upper
            ' bound. A first message of 5 characters gives bound 5, a 6-byte array whose last byte
            ' stays zero as the terminator.
            Dim iStringOffset As Integer = -1

            For Each oEvent In moEvents
                For Each oEventState In oEvent.States
                    If Not oEventState.Treatments Is Nothing Then
                        oSmsTreat = oEventState.Treatments.Item(eServiceType.SMS)
                        If Not oSmsTreat Is Nothing Then
                            ' ExportedMessage is set only by pBuildOutgoingEventSection, and if it
                            ' is Nothing, sString.Length throws NullReferenceException.
                            sString = oSmsTreat.ExportedMessage
                            baOutSmsString = ExportManager.StringToByte(sString)
                            iStringOffset += sString.Length + 1
                            ReDim Preserve baSmsStringContainer(iStringOffset)
                            ' iSmsStringOffsetContainer is the write position and always stays one
                            ' above iStringOffset.
                            baOutSmsString.CopyTo(baSmsStringContainer, iSmsStringOffsetContainer)
                            iSmsStringOffsetContainer += sString.Length + 1
                        End If
                    End If
                Next
            Next

            ''Now testing the trends events
            If Not moTrendEvent Is Nothing Then
                For Each sSmsTrendEventState In moTrendEvent.States
                    If Not sSmsTrendEventState.Treatments Is Nothing Then
                        oSmsTreat = sSmsTrendEventState.Treatments.Item(eServiceType.SMS)
                        If Not oSmsTreat Is Nothing Then
                            sString = oSmsTreat.ExportedMessage
                            baOutSmsString = ExportManager.StringToByte(sString)
                            iStringOffset += sString.Length + 1
                            ReDim Preserve baSmsStringContainer(iStringOffset)
                            baOutSmsString.CopyTo(baSmsStringContainer, iSmsStringOffsetContainer)
                            iSmsStringOffsetContainer += sString.Length + 1
                        End If
                    End If
                Next
            End If

            ' Returning Nothing when no SMS treatment exists makes CompileSmsArea leave out the
            ' string section and its descriptor.
            If Not baSmsStringContainer Is Nothing Then
                Return New CDBSmsTable(baSmsStringContainer, -1, String.Empty, eCDBSmsTable.SmsStringSection)
            End If

            Return Nothing
        End Function

        ' *************************************************************************************************
        ' *
        ' *   Builds Sms Dynamic variables
        ' *
        ' *   Modifications:
        ' *      
        ' *
        ' *************************************************************************************************
        Private Function pBuildSmsVariableInfo(ByVal oSmsService As SmsService, ByVal addBook As AddressBook) As CDBSmsTable
            ' Builds the variable info table and assigns export indexes along the way. It holds
            ' the location value in Location.Type.Length + 1 bytes, followed by one 36-byte
            ' descriptor for each contact that has an SMS property.
            Dim baPhoneDescriptor(DIM_PHONE_NUMBER_DESCRIPTOR - 1) As Byte
            Dim baTelephoneNum(DIM_TELEPHONE_NUMBER - 1) As Byte
            Dim baContactName(DIM_CONTACT_NAME - 1) As Byte
            Dim baVariablesInfo() As Byte
            Dim iOffset As Integer
            Dim iIndex As Int16 = 0
            ' ReDim with this upper bound gives Type.Length + 1 + 36 * n bytes. A 6-character type
            ' with 2 numbers gives bound 78, which is 79 bytes: the name at 0-6 and descriptors at
            ' 7 and 43.
            Dim iStrLength As Integer = oSmsService.Location.Type.Length + (addBook.NumberOfPhoneNumbers * DIM_PHONE_NUMBER_DESCRIPTOR)

            'Creating an array of 36 bytes per phone Number
            ReDim baVariablesInfo(iStrLength)

            'First copy name of 'Module' into baVariableInfo array

            Dim sResourceName As String = oSmsService.Location.Value.ToString
            ' Sized Type.Length + 1, and CopyTo throws ArgumentException if the location value's
            ' bytes do not fit.
            Dim baSmsString(oSmsService.Location.Type.Length) As Byte
            ExportManager.StringToByte(sResourceName).CopyTo(baSmsString, 0)
            baSmsString.CopyTo(baVariablesInfo, iOffset)
            ' The location takes export index 0. Each SMS contact then takes two consecutive
            ' indexes, contact first and phone property second: 1 and 2, then 3 and 4.
            oSmsService.Location.ExportIndex = iIndex
            iIndex += 1

            ' This position has to match the second resource offset written by
            ' pBuildInOutResSection.
            iOffset = iOffset + oSmsService.Location.Type.Length + 1
            Dim sPhoneNumber, sContactName As String
            Dim oContact As Contact
            Dim oGroup As Group
            Dim phoneNumber As IContactProperty

            'Starting group iteration
            For Each oGroup In addBook.Groups
                'Starting contact iteration
                For Each oContact In oGroup.Contacts
                    ' NumberOfPhoneNumbers has to cover every contact that has an SMS property
                    ' here, otherwise the descriptor CopyTo runs past the end of the array.
                    phoneNumber = oContact.GetProperty(eServiceType.SMS)
                    'Do we have a valid phone number for this contact???
                    If Not phoneNumber Is Nothing Then
                        oContact.ExportIndex = iIndex
                        iIndex += 1 'Move to next index , every contact which has a sms number
                        phoneNumber.ExportIndex = iIndex
                        iIndex += 1 'Move to next index , every contact which has a sms number
                        sPhoneNumber = phoneNumber.Address

                        'Constructing descriptor for Cell Phone Number

                        'Populate phone descriptor with data
                        baPhoneDescriptor(0) = CByte(oGroup.Index) 'We need the absolute 0 base index cause we it wil be 0 for SMS module
                        baPhoneDescriptor(1) = PASSWORD_ID_RELATED
                        baPhoneDescriptor(2) = IN_FLAGS
                        baPhoneDescriptor(3) = OUT_FLAGS

                        baSmsString = ExportManager.StringToByte(sPhoneNumber)
                        ' Numbers and names longer than 16 bytes make CopyTo throw, and shorter
                        ' ones leave the rest of their field zero.
                        baSmsString.CopyTo(baTelephoneNum, 0)
                        baTelephoneNum.CopyTo(baPhoneDescriptor, 4)

                        sContactName = oContact.Name
                        baSmsString = ExportManager.StringToByte(sContactName)
                        baSmsString.CopyTo(baContactName, 0)
                        baContactName.CopyTo(baPhoneDescriptor, 20)

                        baPhoneDescriptor.CopyTo(baVariablesInfo, iOffset)

                        ' Clearing stops a shorter next number or name from inheriting trailing
                        ' bytes of this one. baPhoneDescriptor needs no clearing because all 36
                        ' bytes are rewritten for each contact.
                        Array.Clear(baTelephoneNum, 0, DIM_TELEPHONE_NUMBER)
                        Array.Clear(baContactName, 0, DIM_CONTACT_NAME)

                        iOffset = iOffset + DIM_PHONE_NUMBER_DESCRIPTOR
                    Else
                        ' Contacts without an SMS property are marked -1 and get no descriptor.
                        oContact.ExportIndex = -1
                    End If
                Next
            Next

            ' Build full string table
            Return New CDBSmsTable(baVariablesInfo, -1, String.Empty, eCDBSmsTable.SmsVariableInfo)

        End Function


#End Region

    End Class
End Namespace
