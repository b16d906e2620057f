Namespace JALBERIO.FX
''' <summary>
''' CDBTable entry tagged with an eCDBPrinterEventTable value; no shown member can change that tag
''' after the constructor runs.
''' </summary>
Public Class CDBPrinterEventTable
    Inherits CDBTable

    Private maArea() As Byte
    Private meType As eCDBPrinterEventTable

    Public Sub New(ByVal area As Byte(), ByVal fwCode As Int16, ByVal description As String, ByVal type As eCDBPrinterEventTable)
        MyBase.New(area, fwCode, description)
        ' Holds the same array instance given to the base constructor, since arrays are reference
        ' types.
        maArea = area
        meType = type
    End Sub

    Public ReadOnly Property [Type]() As eCDBPrinterEventTable
        Get
            Return meType
        End Get
    End Property


End Class
End Namespace
