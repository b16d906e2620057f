Namespace JALBERIO.FX
Public Class CDBFaxEventTable
    Inherits CDBTable

    Private maArea() As Byte
    Private meType As eCDBFaxEventTable

    ''' <summary>
    ''' Passes area, fwCode and description to CDBTable first, then stores the fax event type for
    ''' the Type property.
    ''' </summary>
    Public Sub New(ByVal area As Byte(), ByVal fwCode As Int16, ByVal description As String, ByVal type As eCDBFaxEventTable)
        MyBase.New(area, fwCode, description)
        ' Array assignment copies only the reference, so caller and base share the same bytes.
        maArea = area
        meType = type
    End Sub

    Public ReadOnly Property [Type]() As eCDBFaxEventTable
        Get
            Return meType
        End Get
    End Property

End Class
End Namespace
