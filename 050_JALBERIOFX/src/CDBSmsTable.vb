' Tags a byte-backed CDBTable with an eCDBSmsTable kind that is set once in the constructor and
' exposed through Type, while the bytes stay in CDBTable.
Namespace JALBERIO.FX
Public Class CDBSmsTable
    Inherits CDBTable

    Private maArea() As Byte
    Private meType As eCDBSmsTable

    Public Sub New(ByVal area As Byte(), ByVal fwCode As Int16, ByVal description As String, ByVal type As eCDBSmsTable)
        MyBase.New(area, fwCode, description)
        maArea = area
        meType = type
    End Sub

    Public ReadOnly Property [Type]() As eCDBSmsTable
        Get
            Return meType
        End Get
    End Property

End Class
End Namespace
