' Builds the two event tables of an events area. The descriptor table has one 12-byte row per
' event. The description table holds the state lists of Logic and ValueChange events. Each
' descriptor row points into the state lists through a running offset. Both builders must
' therefore walk the same collection in the same order with the same event-type filter.
' Per-service positions, in treatment bytes and in state-option bits, follow the iteration order
' of the services collection. Subclasses supply CompileEventsArea.
Imports System.Security.Cryptography

Imports JALBERIO.Common.Events
Imports JALBERIO.Common.Items
Imports JALBERIO.Common.Types
Imports JALBERIO.FX.Applications
Imports JALBERIO.FX.Common
Imports JALBERIO.FX.Compilers.Objects
Imports JALBERIO.FX.Devices
Imports JALBERIO.FX.Events
Imports JALBERIO.FX.Objects
Imports JALBERIO.FX.Profiles

Namespace JALBERIO.FX.Compilers
    Public MustInherit Class NewEventsCompiler

        Protected Const DIM_VERSION_NUMBER As Integer = 1
        Protected Const DIM_NUMBER_OF_EVENTS As Integer = 1
        Protected Const DIM_EVENT_HEADER As Integer = 2
        Protected Const DIM_EVENT_TYPE As Integer = 1
        Protected Const DIM_EVENT_CONFIG As Integer = 1
        Protected Const DIM_EVENT_REFERENCE As Integer = 2
        Protected Const DIM_OFFSET_TO_EVENT_CONDITION As Integer = 2
        Protected Const DIM_TREATMENT_DESCRIPTORS As Integer = 6
        ''' <summary>
        ''' A row is 1 type + 1 mode + 2 reference + 2 offset + 6 treatment bytes = 12.
        ''' </summary>
        Protected Const DIM_EVENT_DESCRIPTORS_TABLE As Integer = 12

        Protected Const DIM_STATE_HEADER As Integer = 1
        Protected Const DIM_STATE_VALUE As Integer = 1
        Protected Const DIM_STATE_TREATMENT As Integer = 1
        Protected Const DIM_STATE_OPTION As Integer = 2

        Protected Const BYTE_LENGTH As Integer = 8

        Private Const FX06_EVENT_AREA_ID As Int16 = &H42
        '66
        Private Const EVENT_AREA_DESCRIPTION As String = "Events Table"

        Protected Shared _oKeyRetriver As KeyRetriver
        ''' <summary>
        ''' Set only by the constructor that takes a dictionary. CreateEventDecriptorsTable uses it
        ''' to turn event keys into application references.
        ''' </summary>
        Private _itemDictionary As CompileDictionary

        Public Sub New()
        End Sub

        Public Sub New(ByVal ItemDictionary As CompileDictionary)
            _itemDictionary = ItemDictionary
        End Sub

        Public MustOverride Function CompileEventsArea(ByVal _Events As EventsCollection) As EventsArea


        ''' <summary>
        ''' Each Logic or ValueChange event yields a block: a state-count byte, then a value byte
        ''' and a service-bitmask byte per state. The blocks are concatenated in collection order,
        ''' so an event with 2 states yields 5 bytes.
        ''' </summary>
        Protected Shared Function CreateEventDecriptionTables(ByVal eCollection As EventsCollection, ByVal services As JALBERIO.FX.Devices.Services.Services) As CDBEventTable
            Dim tempCDBEventTable As Byte() = Nothing
            Dim tempByte As Byte()
            Dim stateDescriptor As Byte() = New Byte(DIM_STATE_OPTION - 1) {}
            Dim stateOption As BitArray
            Dim count As Integer
            ' Starting at -1 keeps offset equal to the last index. After a 5-byte first block,
            ' ReDim Preserve to 4 gives exactly 5 bytes, while count, the next write position,
            ' becomes 5.
            Dim offset As Integer = -1
            Dim index As Integer
            Dim treatmentIndex As Integer
            Dim eventState As JALBERIO.FX.Events.LogicEventState

            For Each logicEvent As ILogicEvent In eCollection
                If logicEvent.Type = JALBERIO.Common.Events.eEventType.Logic_event Or logicEvent.Type = JALBERIO.Common.Events.eEventType.ValueChangeEvent Then
                    ' More than 255 states aborts the build: a message box is shown and a 1-byte
                    ' zero table is returned instead.
                    If logicEvent.States.Count <= 255 Then
                        ReDim tempByte((logicEvent.States.Count * 2))
                        tempByte(0) = CByte(logicEvent.States.Count)
                    Else
                        MsgBox("Export failed,for each variables under event is possible enable at the most 255 states")
                        ReDim tempCDBEventTable(DIM_NUMBER_OF_EVENTS - 1)
                        Return New CDBEventTable(tempCDBEventTable, -1, "Event description tables", eCDBEventTable.EventDescriptionTable)
                    End If

                    index = 1
                    For Each temp As JALBERIO.Common.Types.IState In logicEvent.States
                        stateOption = New BitArray(BYTE_LENGTH, False)
                        ' CByte requires each state value to fit in 0–255.
                        stateDescriptor(0) = CByte(temp.Value)
                        eventState = DirectCast(temp, JALBERIO.FX.Events.LogicEventState)

                        Dim times As Integer = 0

                        ' Bit n is set when any treatment of the state targets the service at
                        ' position n. The array has eight bits, so positions run from 0 to 7.
                        If eventState.Treatments IsNot Nothing AndAlso services IsNot Nothing Then
                            For Each dispService As JALBERIO.FX.Devices.Services.Service In services
                                For treatmentIndex = 0 To eventState.Treatments.Count - 1
                                    If dispService.Type = eventState.Treatments.Item(treatmentIndex).ServiceType Then
                                        stateOption(times) = True
                                    End If
                                Next
                                times = times + 1
                            Next
                        End If

                        stateDescriptor(1) = ExportManager.BitsToByte(stateOption)
                        stateDescriptor.CopyTo(tempByte, index)
                        index = index + 2
                    Next

                    offset = offset + tempByte.Length
                    ReDim Preserve tempCDBEventTable(offset)
                    tempByte.CopyTo(tempCDBEventTable, count)
                    count = count + tempByte.Length

                End If
            Next

            ' If no event has the Logic or ValueChange type, the table array is still Nothing
            ' here.
            Return New CDBEventTable(tempCDBEventTable, -1, "Event description tables", eCDBEventTable.EventDescriptionTable)

        End Function


        ''' <summary>
        ''' One 12-byte descriptor per event, in collection order: type, mode, application
        ''' reference of the event key, offset of the event's conditions from the area start and
        ''' the six treatment descriptors.
        ''' </summary>
        Protected Function CreateEventDecriptorsTable(ByVal eCollection As EventsCollection, ByVal services As JALBERIO.FX.Devices.Services.Services) As CDBEventTable
            Return New CDBEventTable(CreateEventDecriptors(eCollection, services, _itemDictionary), -1, "Event descriptors table", eCDBEventTable.EventDescriptors)
        End Function

        Friend Shared Function CreateEventDecriptors(ByVal eCollection As EventsCollection, ByVal services As JALBERIO.FX.Devices.Services.Services, ByVal itemDictionary As CompileDictionary) As Byte()
            ' Rows are reserved for every event, including those that have no block in the
            ' description table.
            Dim eventDescTable(eCollection.Count * DIM_EVENT_DESCRIPTORS_TABLE - 1) As Byte
            Dim eventDescRow(DIM_EVENT_DESCRIPTORS_TABLE - 1) As Byte
            Dim reference(DIM_EVENT_REFERENCE - 1) As Byte
            Dim endTable As Integer = 0
            ' Conditions start after the 2-byte header and all rows. With 3 events this is 2+36 =
            ' 38. After a Logic event with 2 states, the next offset is 38+5 = 43.
            Dim conditionOffset As Integer = DIM_EVENT_HEADER + DIM_EVENT_DESCRIPTORS_TABLE * eCollection.Count

            For Each logicEvent As ILogicEvent In eCollection
                eventDescRow(0) = CByte(logicEvent.Type)
                eventDescRow(1) = CreateEventModeDescriptor(CType(logicEvent, BaseEvent))
                ' Manual events, and events the dictionary holds no reference for, get zeros.
                ReDim reference(DIM_EVENT_REFERENCE - 1)
                If logicEvent.Type <> JALBERIO.Common.Events.eEventType.Manual Then
                    ExportManager.HexToByte(itemDictionary.GetApplicationReference(logicEvent.EventKey)).CopyTo(reference, 0)
                End If
                reference.CopyTo(eventDescRow, 2)
                ' Events that add no block still get the current offset. Convert.ToUInt16 throws
                ' if the offset exceeds 65535.
                ExportManager.SwapBytes(BitConverter.GetBytes(Convert.ToUInt16(conditionOffset))).CopyTo(eventDescRow, 4)
                CreateTreatmentDescriptor(logicEvent, services).CopyTo(eventDescRow, 6)

                eventDescRow.CopyTo(eventDescTable, endTable)
                endTable += DIM_EVENT_DESCRIPTORS_TABLE
                ' Only events whose conditions the description table holds (Logic; ValueChangeEvent in
                ' CreateEventDecriptionTables) move the offset on.
                If logicEvent.Type = JALBERIO.Common.Events.eEventType.Logic_event Or logicEvent.Type = JALBERIO.Common.Events.eEventType.ValueChangeEvent Then
                    ' The +1 is the state-count byte, so this step equals the block size in
                    ' CreateEventDecriptionTables.
                    conditionOffset += logicEvent.States.Count * 2 + 1
                End If
            Next

            Return eventDescTable
        End Function

        ''' <summary>
        ''' One byte per service, at the service's position: the service type in the low nibble
        ''' and the event's priority for it in the high nibble; zero where the event sets none.
        ''' </summary>
        Protected Shared Function CreateTreatmentDescriptor(ByVal logicEvent As IEvent, ByVal services As JALBERIO.FX.Devices.Services.Services) As Byte()
            Dim treatment(DIM_TREATMENT_DESCRIPTORS - 1) As Byte
            Dim position As Integer = 0

            If services IsNot Nothing Then
                For Each service As JALBERIO.FX.Devices.Services.Service In services
                    If service.Type <> JALBERIO.Common.Services.eServiceType.Unknown AndAlso logicEvent.NotificationPriorities IsNot Nothing Then
                        For Each priority As INotificationPriority In logicEvent.NotificationPriorities
                            If priority.ServiceType = service.Type Then
                                ' For example, service type 2 with priority 3 gives &H32. CByte
                                ' requires the combined value to fit in a byte.
                                treatment(position) = CByte(CInt(priority.ServiceType) Or (priority.Priority << 4))
                            End If
                        Next
                    End If
                    ' Position advances for every service, including skipped Unknown ones, so byte
                    ' positions stay aligned with the services collection.
                    position += 1
                Next
            End If

            Return treatment
        End Function

        ''' <summary>
        ''' Bits 3 and 4 both copy SendUI and bit 2 is AckRequired. Exactly one of bit 1 (broadcast)
        ''' or bit 0 (not broadcast) is set.
        ''' </summary>
        Protected Shared Function CreateEventModeDescriptor(ByVal logicEvent As BaseEvent) As Byte

            Dim bytData As New BitArray(BYTE_LENGTH, False)

            bytData.Item(4) = logicEvent.SendUI
            bytData.Item(3) = logicEvent.SendUI
            bytData.Item(2) = logicEvent.AckRequired

            If logicEvent.Broadcast Then
                bytData.Item(1) = True
            Else
                bytData.Item(0) = True
            End If

            Return ExportManager.BitsToByte(bytData)

        End Function


    End Class

End Namespace
