' Builds the event area of a distributed device from an events collection: CompileEventsArea
' creates an area with the id and description below, then adds a two-byte header table, an event
' descriptors table and the description tables, the last two built from the events and the
' services given to the constructor.
Imports JALBERIO.Common.Items
Imports JALBERIO.FX.Events
Imports JALBERIO.FX.Compilers
Namespace JALBERIO.FX.Compilers


    ''' -----------------------------------------------------------------------------
    ''' <exclude />
    ''' <summary>
    ''' Compile Event Objects created in the Composer
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Class DistributedEventsCompiler
        Inherits NewEventsCompiler
        Private Const DIST_EVENT_AREA As Short = &H1E
        Private Const DIST_EVENT_AREA_DESC As String = "Event Area"

        ''' <summary>
        ''' Kept from the constructor and used only when CompileEventsArea passes it to both table
        ''' builders.
        ''' </summary>
        Private _services As JALBERIO.FX.Devices.Services.Services

        ''' -----------------------------------------------------------------------------
        ''' <exclude />
        ''' <summary>
        ''' Constructor 
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Public Sub New(ByVal ItemDictionary As CompileDictionary, ByVal services As JALBERIO.FX.Devices.Services.Services)
            MyBase.New(ItemDictionary)
            Me._services = services
        End Sub


        ''' -----------------------------------------------------------------------------
        ''' <exclude />
        ''' <summary>
        ''' Compile the Event Area object
        ''' </summary>
        ''' <param name="_Events">Object with the complete event area</param>
        ''' -----------------------------------------------------------------------------
        Public Overrides Function CompileEventsArea(ByVal _Events As EventsCollection) As EventsArea
            Dim lsHeader(1) As Byte
            Dim lcdbEventsArea As EventsArea
            lcdbEventsArea = New EventsArea(DIST_EVENT_AREA, DIST_EVENT_AREA_DESC)
            lsHeader(0) = &H1S
            ' Byte 0 is the version number 1 and byte 1 is the event count, so with default
            ' overflow checks more than 255 events makes CType raise an OverflowException.
            lsHeader(1) = CType(_Events.Count, Byte)
            Dim cdbEHeader As New CDBEventTable(lsHeader, CDBTable.VARIABLE_LENGTH, "Event Header", eCDBEventTable.EventHeader)
            lcdbEventsArea.AddTable(cdbEHeader)
            lcdbEventsArea.AddTable(CreateEventDecriptorsTable(_Events, _services))
            ' Called on the shared NewEventsCompiler method by class name, so an override on this
            ' instance is not used here.
            lcdbEventsArea.AddTable(NewEventsCompiler.CreateEventDecriptionTables(_Events, _services))
            Return lcdbEventsArea
        End Function
    End Class
End Namespace
