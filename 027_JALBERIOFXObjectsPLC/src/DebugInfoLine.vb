''' <summary>
''' A source line (from 1) and the code word (from 0) compiled from it.
''' </summary>
Public Class DebugInfoLine
    Friend LineIndex As Integer = 0
    Friend UsedLineIndex As Integer = 0

    ReadOnly Property Index() As Integer
        Get
            Index = LineIndex
        End Get
    End Property

    ReadOnly Property UsedIndex() As Integer
        Get
            UsedIndex = UsedLineIndex
        End Get
    End Property

End Class
