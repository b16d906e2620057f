' Tags a byte-backed CDBTable with an eCDBDisplayTable kind that is fixed at construction; the
' display-table indexer of CDBTables matches tables against this kind.
Namespace JALBERIO.FX
Public Class CDBDisplayTable
    Inherits CDBTable

    Private maArea() As Byte
    Private meType As eCDBDisplayTable

    Public Sub New(ByVal area As Byte(), ByVal fwCode As Int16, ByVal description As String, ByVal type As eCDBDisplayTable)
        MyBase.New(area, fwCode, description)
        maArea = area
        meType = type
    End Sub

    Public ReadOnly Property [Type]() As eCDBDisplayTable
        Get
            Return meType
        End Get
    End Property

End Class
End Namespace
