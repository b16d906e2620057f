Namespace JALBERIO.FX
''' <summary>
''' CDBTable entry for web events, with its event type fixed by the constructor and exposed
''' read-only.
''' </summary>
Public Class CDBWebEventTable
    Inherits CDBTable

    Private maArea() As Byte
    Private meType As eCDBWebEventTable

    Public Sub New(ByVal area As Byte(), ByVal fwCode As Int16, ByVal description As String, ByVal type As eCDBWebEventTable)
        MyBase.New(area, fwCode, description)
        ' Shares the caller's array rather than cloning it, so its contents can still change from
        ' outside.
        maArea = area
        meType = type
    End Sub

    Public ReadOnly Property [Type]() As eCDBWebEventTable
        Get
            Return meType
        End Get
    End Property

End Class
End Namespace
