' Tags a byte-backed CDBTable with an eCDBTrendTable kind that is set once in the constructor and
' read through Type, while the bytes stay in CDBTable.
Namespace JALBERIO.FX
Public Class CDBTrendsTable
    Inherits CDBTable

    Private maArea() As Byte
    Private meType As eCDBTrendTable

    Public Sub New(ByVal area As Byte(), ByVal fwCode As Int16, ByVal description As String, ByVal type As eCDBTrendTable)
        MyBase.New(area, fwCode, description)
        maArea = area
        meType = type
    End Sub

    Public ReadOnly Property [Type]() As eCDBTrendTable
        Get
            Return meType
        End Get
    End Property

End Class
End Namespace
