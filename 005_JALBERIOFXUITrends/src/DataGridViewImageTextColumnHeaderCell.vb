''' <summary>
''' Column header showing an icon (the service's) before its text.
''' </summary>
Public Class DataGridViewImageTextColumnHeaderCell
    Inherits DataGridViewColumnHeaderCell

    Private _icon As Icon

    Public Property Icon() As Icon
        Get
            Return _icon
        End Get
        Set(ByVal value As Icon)
            _icon = value
        End Set
    End Property

    Protected Overrides Sub Paint(ByVal graphics As Graphics, ByVal clipBounds As Rectangle, ByVal cellBounds As Rectangle, ByVal rowIndex As Integer, ByVal dataGridViewElementState As DataGridViewElementStates, ByVal value As Object, ByVal formattedValue As Object, ByVal errorText As String, ByVal cellStyle As DataGridViewCellStyle, ByVal advancedBorderStyle As DataGridViewAdvancedBorderStyle, ByVal paintParts As DataGridViewPaintParts)
        If _icon IsNot Nothing Then
            ' Widens only the left padding, by the icon width plus 4 pixels, so the base paint
            ' places the text clear of the icon; a 16-pixel icon gives a left padding of 20.
            cellStyle.Padding = New Padding(_icon.Width + 4, cellStyle.Padding.Top, cellStyle.Padding.Right, cellStyle.Padding.Bottom)
        End If
        MyBase.Paint(graphics, clipBounds, cellBounds, rowIndex, dataGridViewElementState, value, formattedValue, errorText, cellStyle, advancedBorderStyle, paintParts)
        If _icon IsNot Nothing Then
            ' The icon is drawn after the base paint so the background does not cover it, 2 pixels
            ' from the left edge and centred vertically: a 24-pixel cell and a 16-pixel icon put
            ' it at Y + 4.
            graphics.DrawIcon(_icon, New Rectangle(cellBounds.X + 2, cellBounds.Y + (cellBounds.Height - _icon.Height) \ 2, _icon.Width, _icon.Height))
        End If
    End Sub

    Public Overrides Function Clone() As Object
        Dim cell As DataGridViewImageTextColumnHeaderCell = CType(MyBase.Clone(), DataGridViewImageTextColumnHeaderCell)
        ' The base clone does not know the icon field, so without this copy a cloned header cell
        ' would paint text only.
        cell.Icon = _icon
        Return cell
    End Function

End Class
