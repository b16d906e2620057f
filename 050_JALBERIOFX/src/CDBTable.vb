Namespace JALBERIO.FX
Public Class CDBTable
    Inherits CDBArea

    ''' <summary>
    ''' The firmware code of a table whose length varies; such tables have no code of their own.
    ''' </summary>
    Public Const VARIABLE_LENGTH As Short = -1

    Private maArea() As Byte

    Public Sub New(ByVal area() As Byte, ByVal fwCode As Int16, ByVal description As String)
        MyBase.New(fwCode, description)
        ' Keeps the caller's array itself, so header updates written through Area change that same
        ' array.
        maArea = area
    End Sub

    Public Overrides ReadOnly Property [Area]() As Byte()
        Get
            Return maArea
        End Get
    End Property

End Class
End Namespace
