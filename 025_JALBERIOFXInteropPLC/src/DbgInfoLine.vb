''' <summary>
''' Read-only COM view of one debug-info line. DbgInfoLines.Create copies both index values from the
''' compiler's debug line into the Friend fields, so only code inside this assembly can set them.
''' </summary>
<ComClass("DC9DE130-AEAC-40EE-826B-92F89D81CE7B", "26618213-7112-48E5-B568-1021A414A74B", "948D72D5-A42F-4059-9400-9A5D5A8D8D04")> _
Public Class DbgInfoLine
    Friend LineIndex As Integer = 0
    Friend UsedLineIndex As Integer = 0
    Public Const ClassId As String = "DC9DE130-AEAC-40EE-826B-92F89D81CE7B"
    Public Const InterfaceId As String = "26618213-7112-48E5-B568-1021A414A74B"
    Public Const EventsId As String = "948D72D5-A42F-4059-9400-9A5D5A8D8D04"
    Public ReadOnly Property Index() As Integer
        Get
            Index = LineIndex
        End Get
    End Property
    Public ReadOnly Property UsedIndex() As Integer
        Get
            UsedIndex = UsedLineIndex
        End Get
    End Property


End Class
