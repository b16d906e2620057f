''' <summary>
''' Read-only COM view of one named PLC variable: its name, index and bit, which only code inside
''' the assembly can set. The bit starts at -1 until a caller assigns it, and memory variables are
''' given bit 0.
''' </summary>
<ComClass("2F0D5DDE-DCAE-4732-A3CB-131FA22DB1E3", "87AB212B-237C-4621-9BE3-1AE9B0479344", "BC6F3314-3A6F-446B-A02E-D743D8A0CB8E")> _
Public Class Variable
    Friend Name As String = ""
    Friend index As Integer = 0
    Friend bit As Integer = -1

    Public Const ClassId As String = "2F0D5DDE-DCAE-4732-A3CB-131FA22DB1E3"
    Public Const InterfaceId As String = "87AB212B-237C-4621-9BE3-1AE9B0479344"
    Public Const EventsId As String = "BC6F3314-3A6F-446B-A02E-D743D8A0CB8E"

    'Properties
    ReadOnly Property VarName() As String
        Get
            VarName = Name
        End Get
    End Property

    ReadOnly Property VaIndex() As Integer
        Get
            VaIndex = index
        End Get
    End Property

    ReadOnly Property VaBit() As Integer
        Get
            VaBit = bit
        End Get
    End Property

End Class
