''' <summary>
''' Column header cell that can show an image to the left of its caption text. Clone copies the
''' image reference, so header copies made by the grid keep the same picture. GetPreferredSize keeps
''' the base width but, when an image is set, makes the height the image height plus 5, so a
''' 32-pixel image gives 37. Paint lets the base draw background and borders with empty text, then,
''' for a non-null value, clips to the cell and draws the image 2 pixels below the top-left corner
''' and the caption in black with the grid's default font, 30 pixels right and 10 down. It then
''' restores the clip saved on entry.
''' </summary>
Public Class DataGridHeaderColum

    Inherits DataGridViewColumnHeaderCell

    Private _image As Drawing.Image

    Public Sub New(ByVal im As System.Drawing.Image)
        MyBase.new()
        _image = im
    End Sub

    Public Sub New()
        MyBase.new()
    End Sub

    Public Overrides Function Clone() As Object
        Dim dataGridViewCell As DataGridHeaderColum = CType(MyBase.Clone(), DataGridHeaderColum)
        dataGridViewCell._image = _image
        Return dataGridViewCell
    End Function

    Protected Overrides Function GetPreferredSize(ByVal graphics As Drawing.Graphics, ByVal cellStyle As System.Windows.Forms.DataGridViewCellStyle, ByVal rowIndex As Integer, ByVal constraintSize As System.Drawing.Size) As System.Drawing.Size
        Dim default_size As Size = MyBase.GetPreferredSize(graphics, cellStyle, rowIndex, constraintSize)
        If _image IsNot Nothing Then
            default_size.Height = CInt((_image.Height + 5))
        End If
        Return default_size
    End Function

    Protected Overrides Sub Paint(ByVal graphics As Drawing.Graphics, ByVal clipBounds As Drawing.Rectangle, ByVal cellBounds As Drawing.Rectangle, ByVal rowIndex As Integer, ByVal cellState As System.Windows.Forms.DataGridViewElementStates, ByVal value As Object, ByVal formattedValue As Object, ByVal errorText As String, ByVal cellStyle As System.Windows.Forms.DataGridViewCellStyle, ByVal advancedBorderStyle As System.Windows.Forms.DataGridViewAdvancedBorderStyle, ByVal paintParts As System.Windows.Forms.DataGridViewPaintParts)

        Dim PreserveClip As Drawing.Region = graphics.Clip

        MyBase.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, "", "", errorText, cellStyle, advancedBorderStyle, paintParts)

        If (value IsNot Nothing) Then
            Using CellClip As New Drawing.Region(cellBounds)
                graphics.Clip = CellClip
            End Using
            graphics.DrawImage(_image, cellBounds.X, cellBounds.Y + 2)
            graphics.DrawString(formattedValue.ToString, Me.DataGridView.DefaultCellStyle.Font, Drawing.Brushes.Black, New PointF(CSng(cellBounds.X + 30), CSng(cellBounds.Y + 10)))
        End If

        graphics.Clip = PreserveClip
        PreserveClip.Dispose()
    End Sub
End Class
