Imports JALBERIO.Common
Imports JALBERIO.Common.Events
Imports JALBERIO.Common.Items
Imports JALBERIO.Common.Types
Imports JALBERIO.FX.Events

Namespace JALBERIO.FX.Compilers
    ''' <summary>
    ''' Compile Event Objects created in the Composer.
    ''' </summary>
    Partial Public Class EventsCompiler

        ''' <exclude />
        ''' General Constants -------------------------------------------------------------
        Private Const FX06_EVENT_AREA_ID As Short = &H42S
        Private Const EVENT_AREA_DESCRIPTION As String = "Events Table"

        ''' CDB Dimension Constants -------------------------------------------------------        
        Private Const DIM_VERSION_NUMBER As Integer = 1
        Private Const DIM_NUMBER_OF_EVENTS As Integer = 1
        Private Const DIM_EVENT_HEADER As Integer = 2
        Private Const DIM_EVENT_TYPE As Integer = 1
        Private Const DIM_EVENT_CONFIG As Integer = 1
        Private Const DIM_EVENT_REFERENCE As Integer = 2
        Private Const DIM_OFFSET_TO_EVENT_CONDITION As Integer = 2
        Private Const DIM_TREATMENT_DESCRIPTORS As Integer = 6
        Private Const DIM_EVENT_DESCRIPTORS_TABLE As Integer = 12
        Private Const DIM_STATE_HEADER As Integer = 1
        Private Const DIM_STATE_VALUE As Integer = 1
        Private Const DIM_STATE_TREATMENT As Integer = 1
        Private Const DIM_STATE_OPTION As Integer = 2
        Private Const BYTE_LENGTH As Integer = 8

        ' Reference to ItemCollection
        Private Shared moCompilingInfo As CompileDictionary

        ' Methods
        ''' <exclude />
        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Compile the Event Area object.
        ''' </summary>
        ''' <param name="compilingInfo">Compilation Dictionary for storing the informatino about the 
        ''' device's configuration items gathered from the source editor.</param>
        ''' <param name="events">The Events Collection Object with all the automation 
        ''' logic configured at the device's controller.</param>
        ''' <returns>An instance of type <see cref="FX.Compilers.EventsArea">EventsArea</see> class.</returns>
        ''' -----------------------------------------------------------------------------
        Public Shared Function CompileEvents(ByVal compilingInfo As CompileDictionary, ByVal events As EventsCollection) As EventsArea
            ' This field is Shared, so each call replaces it for every later compilation. It must
            ' be set here before pCompileEventsArea runs.
            moCompilingInfo = compilingInfo
            Return pCompileEventsArea(events)
        End Function

        ''' -----------------------------------------------------------------------------
        ''' <exclude />
        ''' <summary>
        ''' Compile the Event Area object
        ''' </summary>
        ''' <params name="events">Collection of events that are present in the device.</params>
        ''' -----------------------------------------------------------------------------
        Private Shared Function pCompileEventsArea(ByVal events As EventsCollection) As EventsArea
            Dim lsHeader As Byte() = New Byte(DIM_EVENT_HEADER - 1) {}
            Dim lcdbEventsArea As EventsArea = New EventsArea(FX06_EVENT_AREA_ID, EVENT_AREA_DESCRIPTION)

            ' Create the Event Header Table
            lsHeader(0) = 1
            ' CByte throws OverflowException for more than 255 events.
            lsHeader(1) = CByte(events.Count)
            Dim cdbEHeader As CDBEventTable = New CDBEventTable(lsHeader, _
                                                                CDBTable.VARIABLE_LENGTH, "Event Header", _
                                                                eCDBEventTable.EventHeader)
            lcdbEventsArea.AddTable(cdbEHeader)

            ' Create the Event Descriptors Table
            lcdbEventsArea.AddTable(pCalculateEventDecriptorsTable(events))

            ' Create the Event Description Table
            lcdbEventsArea.AddTable(pCalculateEventDecriptionTables(events))

            Return lcdbEventsArea

        End Function

        ''' -----------------------------------------------------------------------------
        ''' <exclude />
        ''' <summary>
        ''' Compile the Event Description Tables
        ''' </summary>
        ''' <params name="eCollection">Collection containing the automation logic 
        ''' configured at the device's controller</params>
        ''' -----------------------------------------------------------------------------
        Private Shared Function pCalculateEventDecriptionTables(ByVal eCollection As EventsCollection) As CDBEventTable

            ' Only Boolean and Multistate events get a block, made of one byte for the state count
            ' and two bytes per state (value, treatment bit map). For example, 3 states give 7
            ' bytes. If no event qualifies, the table is built from Nothing.
            Dim liOffset As Integer
            Dim lsTemp() As Byte
            Dim lsEventTable() As Byte = Nothing
            Dim lsEventIndex(1) As Byte
            Dim lsBitMap As System.Collections.BitArray = New System.Collections.BitArray(8, False)
            ' This starts at -1 because ReDim Preserve takes the last index; after a 7-byte first
            ' block it is 6, giving a 7-byte table.
            Dim liRunIndex As Integer = -1
            Dim liTableRunIdx As Integer
            Dim liTmpIndex As Integer
            ' As all those events are of ILogicEvent type, they all implement the IState interface, so 
            ' it is possible cast as a Statable event.
            Dim logicEvent As ILogicEvent
            Dim eventState As IState
            Dim treatedState As LogicEventState

            For Each logicEvent In eCollection

                If logicEvent.Type = eEventType.Logic_event Or logicEvent.Type = eEventType.Logic_event Then
                    ' Create the first table for the current Event description.
                    If (logicEvent.States.Count <= Byte.MaxValue) Then
                        ' Add 1 Byte for the table size and two bytes for each state of the event
                        liTmpIndex = logicEvent.States.Count * (2) + 1
                        ReDim lsTemp(liTmpIndex - 1)
                        lsTemp(0) = CByte(logicEvent.States.Count)
                    Else
                        ' With more than 255 states the export stops: a message box is shown and a
                        ' one-byte table replaces everything built so far.
                        MsgBox("Export failed,for each variables under event is possible enable at the most 255 states")
                        ReDim lsEventTable(0)
                        Return New CDBEventTable(lsEventTable, CDBTable.VARIABLE_LENGTH, "Event description tables", eCDBEventTable.EventDescriptionTable)
                    End If

                    ' LOOP 1] Move through all states and their treatments 
                    liTmpIndex = 1
                    For Each eventState In logicEvent.States

                        ' CByte throws OverflowException if a state value is outside 0 to 255.
                        lsEventIndex(0) = CByte(eventState.Value)

                        lsBitMap.SetAll(False)
                        treatedState = eventState
                        ' Build the treatment array and save each treatment that is configured 
                        ' contains an index of the treatment
                        If Not treatedState.Treatments Is Nothing Then
                            ' Walk through all supported treatment types
                            For liTableRunIdx = 0 To treatedState.Treatments.Count - 1
                                ' Bits 0 to Treatments.Count - 1 are set, so the map records how
                                ' many treatments exist, not which types. BitArray throws
                                ' ArgumentOutOfRangeException above 8.
                                lsBitMap(liTableRunIdx) = True
                            Next liTableRunIdx
                        End If

                        ' calculate the bit map
                        lsEventIndex(1) = ExportManager.BitsToByte(lsBitMap)

                        lsEventIndex.CopyTo(lsTemp, liTmpIndex)
                        liTmpIndex = liTmpIndex + lsEventIndex.Length
                    Next

                    ' increase the current index 
                    liRunIndex = liRunIndex + lsTemp.Length
                    ReDim Preserve lsEventTable(liRunIndex)
                    lsTemp.CopyTo(lsEventTable, liOffset)
                    liOffset = liOffset + lsTemp.Length
                End If
            Next

            Return New CDBEventTable(lsEventTable, CDBTable.VARIABLE_LENGTH, "Event description tables", eCDBEventTable.EventDescriptionTable)

        End Function

        ''' -----------------------------------------------------------------------------
        ''' <exclude />
        ''' <summary>
        ''' Compile the Event Mode type descriptor byte
        ''' </summary>
        ''' <param name="logicEvent">Logic Event Object that has the information about the 
        ''' characteristics of the logic event.</param>
        ''' -----------------------------------------------------------------------------
        Private Shared Function pCalculateEventModeDescriptor(ByVal logicEvent As ILogicEvent) As Byte

            ' These are BitArray positions, and their place in the byte depends on
            ' ExportManager.BitsToByte. Positions 3 and 4 both carry SendUI, position 2 carries
            ' AckRequired, and exactly one of 1 (broadcast) or 0 (not broadcast) is set.
            Dim lsBitMap As System.Collections.BitArray = New System.Collections.BitArray(8, False)
            lsBitMap.Item(4) = logicEvent.SendUI
            lsBitMap.Item(3) = logicEvent.SendUI
            lsBitMap.Item(2) = logicEvent.AckRequired

            If logicEvent.Broadcast = True Then
                lsBitMap.Item(1) = True
            Else
                lsBitMap.Item(0) = True
            End If

            Return ExportManager.BitsToByte(lsBitMap)
        End Function

    End Class

End Namespace
