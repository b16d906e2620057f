''' <summary>
''' Check box cell that can be drawn as disabled through its own Enabled flag, which starts True and
''' is copied by Clone. The flag only changes painting in this class: when enabled, the base class
''' paints as usual. When disabled, it fills the background, using the selection color if the owning
''' row is selected, and draws the borders, each only if paintParts asks for it, then always draws a
''' checked or unchecked disabled glyph, chosen by Convert.ToBoolean of the value. The glyph is
''' centred with integer halves and shifted 1 pixel left: for a cell at (100, 20), 50 by 20, and a
''' 13 by 13 glyph, the corner is (118, 24).
''' </summary>
Public Class DataGridViewExtendedCheckBox
    Inherits Windows.Forms.DataGridViewCheckBoxCell

    Dim _IsEnabled As Boolean = True

    Public Shadows Property Enabled() As Boolean
        Get
            Return (_IsEnabled)
        End Get
        Set(ByVal value As Boolean)
            _IsEnabled = value
        End Set
    End Property

    Public Overrides Function Clone() As Object
        Dim dataGridViewCell As DataGridViewExtendedCheckBox = CType(MyBase.Clone(), DataGridViewExtendedCheckBox)
        dataGridViewCell.Enabled = Me.Enabled
        Return dataGridViewCell
    End Function
    Protected Overrides Sub Paint(ByVal graphics As Drawing.Graphics, ByVal clipBounds As Drawing.Rectangle, ByVal cellBounds As Drawing.Rectangle, ByVal rowIndex As Integer, ByVal elementState As System.Windows.Forms.DataGridViewElementStates, ByVal value As Object, ByVal formattedValue As Object, ByVal errorText As String, ByVal cellStyle As System.Windows.Forms.DataGridViewCellStyle, ByVal advancedBorderStyle As System.Windows.Forms.DataGridViewAdvancedBorderStyle, ByVal paintParts As System.Windows.Forms.DataGridViewPaintParts)

        If Not _IsEnabled Then
            'do not allow paint content
            If ((paintParts And DataGridViewPaintParts.Background) = DataGridViewPaintParts.Background) Then
                'Allow paint background only, using the same rule than base paint behaviour
                Dim cellBackground As System.Drawing.Color
                If Me.OwningRow.Selected Then
                    cellBackground = cellStyle.SelectionBackColor
                Else
                    cellBackground = cellStyle.BackColor
                End If
                Dim cellBackground_brush As New SolidBrush(cellBackground)
                graphics.FillRectangle(cellBackground_brush, cellBounds)
                cellBackground_brush.Dispose()

            End If

            If ((paintParts And DataGridViewPaintParts.Border) = DataGridViewPaintParts.Border) Then
                'Allow to paint borders, using base class runtime code.
                PaintBorder(graphics, clipBounds, cellBounds, cellStyle, advancedBorderStyle)

            End If


            Dim point As New System.Drawing.Point(cellBounds.X, cellBounds.Y)
            point.X = point.X + (cellBounds.Width \ 2) - 1
            point.Y = point.Y + (cellBounds.Height \ 2)

            If Convert.ToBoolean(value) Then
                'Ckecked or selected
                Dim size As Size = CheckBoxRenderer.GetGlyphSize(graphics, System.Windows.Forms.VisualStyles.CheckBoxState.CheckedDisabled)
                point.X = point.X - (size.Width \ 2)
                point.Y = point.Y - (size.Height \ 2)
                CheckBoxRenderer.DrawCheckBox(graphics, point, System.Windows.Forms.VisualStyles.CheckBoxState.CheckedDisabled)
            Else
                'Non ckecked or non selected
                Dim size As Size = CheckBoxRenderer.GetGlyphSize(graphics, System.Windows.Forms.VisualStyles.CheckBoxState.UncheckedDisabled)
                point.X = point.X - (size.Width \ 2)
                point.Y = point.Y - (size.Height \ 2)
                CheckBoxRenderer.DrawCheckBox(graphics, point, System.Windows.Forms.VisualStyles.CheckBoxState.UncheckedDisabled)
            End If
        Else
            MyBase.Paint(graphics, clipBounds, cellBounds, rowIndex, elementState, value, formattedValue, errorText, cellStyle, advancedBorderStyle, paintParts)
        End If
    End Sub
End Class
