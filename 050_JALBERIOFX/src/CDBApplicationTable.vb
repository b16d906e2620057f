' Tags a byte-backed CDBTable with an eCDBApplicationTable kind that is fixed at construction; the
' application-table indexer of CDBTables finds tables by comparing against this kind.
Namespace JALBERIO.FX
Public Class CDBApplicationTable
    Inherits CDBTable

    Private maArea() As Byte
    Private meType As eCDBApplicationTable

    Public Sub New(ByVal area As Byte(), ByVal fwCode As Int16, ByVal description As String, ByVal type As eCDBApplicationTable)
        MyBase.New(area, fwCode, description)
        maArea = area
        meType = type
    End Sub

    Public ReadOnly Property [Type]() As eCDBApplicationTable
        Get
            Return meType
        End Get
    End Property

End Class
End Namespace
