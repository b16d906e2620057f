Imports JALBERIO.FX.Events

Namespace JALBERIO.FX.Compilers


    ''' <summary>
    ''' The event area is a 2-byte header (1, event count), then the descriptor table and the
    ''' description table, in the order they are added.
    ''' </summary>
    Public Class IntermediateEventsCompiler
        Inherits NewEventsCompiler

#Region " Class Constants"
        Private Const FX06_EVENT_AREA_ID As Short = 66
        Private Const EVENT_AREA_DESCRIPTION As String = "Events Table"
#End Region


#Region " Public Functions "
        ' *****************************************************************************************************
        ' *
        ' *   Event Area Compilation Method
        ' *
        ' *****************************************************************************************************
        Public Overrides Function CompileEventsArea(ByVal _Events As EventsCollection) As EventsArea
            Dim oEventsArea As EventsArea
            Dim oEventsTable As CDBEventTable
            Dim baEventHeader(1) As Byte
            'create the event area
            oEventsArea = New EventsArea(FX06_EVENT_AREA_ID, EVENT_AREA_DESCRIPTION)

            'build the first table in the area (the header)
            baEventHeader(0) = 1        'version of Event compiler
            ' CType to Byte throws OverflowException above 255 events, so the area holds at most
            ' 255.
            baEventHeader(1) = CType(_Events.Count, Byte)   'number of events
            oEventsTable = New CDBEventTable(baEventHeader, -1, "Event Header", eCDBEventTable.EventHeader)
            oEventsArea.AddTable(oEventsTable)

            'now build the actual descriptor table
            oEventsArea.AddTable(CreateEventDecriptorsTable(_Events, Nothing))

            'finally build the text descriptors
            oEventsArea.AddTable(CreateEventDecriptionTables(_Events, Nothing))

            'return the completed table
            Return oEventsArea
        End Function


#End Region

    End Class

End Namespace
