' Tags a byte-backed CDBTable with an eCDBEventTable kind that is fixed at construction; the
' event-table indexer of CDBTables matches tables against this kind.
Namespace JALBERIO.FX
Public Class CDBEventTable
    Inherits CDBTable

    Private maArea() As Byte
    Private meType As eCDBEventTable

    Public Sub New(ByVal area As Byte(), ByVal fwCode As Int16, ByVal description As String, ByVal type As eCDBEventTable)
        MyBase.New(area, fwCode, description)
        maArea = area
        meType = type
    End Sub

    Public ReadOnly Property [Type]() As eCDBEventTable
        Get
            Return meType
        End Get
    End Property

End Class
End Namespace
