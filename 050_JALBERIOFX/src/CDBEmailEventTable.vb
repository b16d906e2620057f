Namespace JALBERIO.FX
''' <summary>
''' CDBTable entry that also carries an email event type, set once by the constructor and then only
''' read.
''' </summary>
Public Class CDBEmailEventTable
    Inherits CDBTable

    Private maArea() As Byte
    Private meType As eCDBEmailEventTable

    Public Sub New(ByVal area As Byte(), ByVal fwCode As Int16, ByVal description As String, ByVal type As eCDBEmailEventTable)
        MyBase.New(area, fwCode, description)
        ' Keeps the caller's array reference, not a copy, so later changes to that array show
        ' here.
        maArea = area
        meType = type
    End Sub

    Public ReadOnly Property [Type]() As eCDBEmailEventTable
        Get
            Return meType
        End Get
    End Property

End Class
End Namespace
