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
    ''' <summary>
    ''' Base for event area compilers. The DIM_ constants are field sizes in bytes.
    ''' </summary>
    Public MustInherit Class NewEventsCompiler

        Protected Const DIM_VERSION_NUMBER As Integer = 1
        Protected Const DIM_NUMBER_OF_EVENTS As Integer = 1
        Protected Const DIM_EVENT_HEADER As Integer = 2
        Protected Const DIM_EVENT_TYPE As Integer = 1
        Protected Const DIM_EVENT_CONFIG As Integer = 1
        Protected Const DIM_EVENT_REFERENCE As Integer = 2
        Protected Const DIM_OFFSET_TO_EVENT_CONDITION As Integer = 2
        Protected Const DIM_TREATMENT_DESCRIPTORS As Integer = 6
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
        Private _itemDictionary As CompileDictionary

        Public Sub New()
        End Sub

        Public Sub New(ByVal ItemDictionary As CompileDictionary)
            _itemDictionary = ItemDictionary
        End Sub

        Public MustOverride Function CompileEventsArea(ByVal _Events As EventsCollection) As EventsArea


        ''' <summary>
        ''' Builds one block per logic or value-change event: a state count byte, then 2 bytes per
        ''' state (value, service bitmask). Blocks are concatenated in collection order, and other
        ''' event types are skipped. For example, 3 states give 7 bytes.
        ''' </summary>
        Protected Shared Function CreateEventDecriptionTables(ByVal eCollection As EventsCollection, ByVal services As JALBERIO.FX.Devices.Services.Services) As CDBEventTable
            Dim tempCDBEventTable As Byte() = Nothing
            Dim tempByte As Byte()
            Dim stateDescriptor As Byte() = New Byte(DIM_STATE_OPTION - 1) {}
            Dim stateOption As BitArray
            Dim count As Integer
            Dim offset As Integer = -1
            Dim index As Integer
            Dim treatmentIndex As Integer
            Dim eventState As JALBERIO.FX.Events.LogicEventState

            For Each logicEvent As ILogicEvent In eCollection
                If logicEvent.Type = JALBERIO.Common.Events.eEventType.LogicEvent Or logicEvent.Type = JALBERIO.Common.Events.eEventType.ValueChangeEvent Then
                    ' The count is stored in one byte. More than 255 states shows a message box
                    ' and returns a one-byte zero table.
                    If logicEvent.States.Count <= 255 Then
                        ReDim tempByte((logicEvent.States.Count * 2))
                        tempByte(0) = CByte(logicEvent.States.Count)
                    Else
                        MsgBox("Export failed,for each variables under event is possible enable at the most 255 states")
                        ReDim tempCDBEventTable(DIM_NUMBER_OF_EVENTS - 1)
                        Return New CDBEventTable(tempCDBEventTable, -1, "Event description tables", eCDBEventTable.Events)
                    End If

                    index = 1
                    For Each temp As JALBERIO.Common.Types.State In logicEvent.States
                        stateOption = New BitArray(BYTE_LENGTH, False)
                        ' CByte requires the state value to be in 0-255.
                        stateDescriptor(0) = CByte(temp.Value)
                        eventState = DirectCast(temp, JALBERIO.FX.Events.LogicEventState)

                        ' The bit position is the service's index in services. The bit is set when
                        ' any treatment of the state has that service type. Only 8 positions
                        ' exist, so at most 8 services can be mapped.
                        Dim times As Integer = 0

                        If eventState.Treatments IsNot Nothing AndAlso services IsNot Nothing Then
                            For Each dispService As JALBERIO.FX.Devices.Service In services
                                For treatmentIndex = 0 To eventState.Treatments.Count - 1
                                    If dispService.Type = eventState.Treatments.Item(treatmentIndex).ServiceType Then
                                        stateOption(times) = True
                                    End If
                                Next
                                times = times + 1
                            Next
                        End If

                        ' stateDescriptor is reused for every state, and both of its bytes are
                        ' rewritten each time.
                        stateDescriptor(1) = ExportManager.BitsToByte(stateOption)
                        stateDescriptor.CopyTo(tempByte, index)
                        index = index + 2
                    Next

                    ' Offset starts at -1 so that ReDim Preserve to offset gives the running total
                    ' length, e.g. blocks of 7 and 5 give 6, then 11, which is 12 bytes.
                    offset = offset + tempByte.Length
                    ReDim Preserve tempCDBEventTable(offset)
                    tempByte.CopyTo(tempCDBEventTable, count)
                    count = count + tempByte.Length

                End If
            Next

            Return New CDBEventTable(tempCDBEventTable, -1, "Event description tables", eCDBEventTable.Events)

        End Function


        ''' <summary>
        ''' SendUI sets bits 3 and 4 and AckRequired sets bit 2. Bit 1 marks broadcast, otherwise
        ''' bit 0 is set.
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
