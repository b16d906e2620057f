Imports JALBERIO.Common.Items
Imports JALBERIO.FX.Events

Namespace JALBERIO.FX.Compilers
    Partial Public Class EventsCompiler

        ''' <summary>
        ''' The event descriptors of the area: one 12-byte row per event, as NewEventsCompiler
        ''' writes them, with no services (the treatment descriptors stay zero).
        ''' </summary>
        Private Shared Function pCalculateEventDecriptorsTable(ByVal events As EventsCollection) As CDBEventTable
            Return New CDBEventTable(NewEventsCompiler.CreateEventDecriptors(events, Nothing, moCompilingInfo), _
                                     CDBTable.VARIABLE_LENGTH, "Event descriptors table", eCDBEventTable.EventDescriptors)
        End Function

    End Class
End Namespace
