''' <summary>
''' A logic variable (index = byte, bit) or a memory variable (index only, bit stays -1).
''' </summary>
Public Class PlcVariable
    Friend Name As String = ""
    Friend index As Integer = 0
    Friend bit As Integer = -1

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
