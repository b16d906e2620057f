Imports System.Windows.Forms
Imports JALBERIO.FX.UI.Common


''' <summary>
''' Text column whose cells draw the Contact icon before their text.
''' </summary>
Public Class ImgTexColum
    Inherits System.Windows.Forms.DataGridViewTextBoxColumn

    Public Sub New()

        ' Set the cell template to the ImgTextCell cell type.
        Me.CellTemplate = New ImgTextCell(My.Resources.EventsImg.Contact)
    End Sub

    ''' <summary>
    ''' MyBase.Clone creates an instance of this same type, so the cast holds.
    ''' </summary>
    Public Overrides Function Clone() As Object
        ' Call the inherited Clone method, then cast the result
        ' to ImgTexColum type. 
        Dim src As ImgTexColum = CType(MyBase.Clone(), ImgTexColum)

        Return src
    End Function
End Class
