' Contract for values that report an invalid flag and render as text.
Namespace JALBERIO.FX.Values
    Public Interface IValue
        ReadOnly Property IsInvalid() As Boolean
        Function ToString() As String
    End Interface
End Namespace
