' Tags a byte-backed CDBTable with an eCDBBACnetTable kind that is set once in the constructor and
' read through Type, while the bytes stay in CDBTable.
Namespace JALBERIO.FX
Public Class CDBBACnetTable
    Inherits CDBTable

    Private maArea() As Byte
    Private meType As eCDBBACnetTable

    Public Sub New(ByVal area As Byte(), ByVal fwCode As Int16, ByVal description As String, ByVal type As eCDBBACnetTable)
        MyBase.New(area, fwCode, description)
        maArea = area
        meType = type
    End Sub

    Public ReadOnly Property [Type]() As eCDBBACnetTable
        Get
            Return meType
        End Get
    End Property

End Class
End Namespace
