' Draws a grid text cell as an icon followed by its text, shifted right by 20 pixels for each
' indentation level. The icon and level are fixed at construction and copied on clone. Painting
' lets the base cell draw the background and borders with empty content, then draws the icon and
' the formatted value itself.
Imports System.Drawing
Imports System.Windows.Forms

Public Class ImgTextCell
    Inherits DataGridViewTextBoxCell

    Private m_oIcon As Icon
    Private m_nLevel As Integer
    Private Const K_HORIZ_INDENTATION As Integer = 20

    Public Sub New(ByVal oIcon As Icon)
        Me.m_oIcon = oIcon
        Me.m_nLevel = 0
    End Sub

    Public Sub New(ByVal oIcon As Icon, ByVal nLevel As Integer)
        Me.m_oIcon = oIcon
        Me.m_nLevel = nLevel
    End Sub

    Public Sub New()
        Me.New(Nothing)
    End Sub

    ''' <summary>
    ''' The base clone builds the copy through the parameterless constructor, which leaves the icon
    ''' Nothing and the level 0, so both fields are copied here.
    ''' </summary>
    Public Overrides Function Clone() As Object
        Dim cell As ImgTextCell = CType(MyBase.Clone(), ImgTextCell)
        cell.m_oIcon = m_oIcon
        cell.m_nLevel = m_nLevel
        Return cell
    End Function

    Protected Overrides Sub Paint(ByVal graphics As Graphics, _
        ByVal clipBounds As Rectangle, ByVal cellBounds As Rectangle, _
        ByVal rowIndex As Integer, ByVal cellState As DataGridViewElementStates, _
        ByVal value As Object, ByVal formattedValue As Object, _
        ByVal errorText As String, ByVal cellStyle As DataGridViewCellStyle, _
        ByVal advancedBorderStyle As DataGridViewAdvancedBorderStyle, _
        ByVal paintParts As DataGridViewPaintParts)


        ' Paint the base content.
        Dim oldClip As Region = graphics.Clip
        ' Passing empty strings as value and formatted value makes the base draw only the
        ' background, borders and error glyph, so the text is not drawn twice.
        MyBase.Paint(graphics, clipBounds, cellBounds, rowIndex, _
            cellState, "", "", errorText, _
            cellStyle, advancedBorderStyle, paintParts)
        ' Draw the icon and text, indented by the cell level.

        Dim p As PointF
        If Not value Is Nothing Then
            Using cellClip As New Region(cellBounds)
                graphics.Clip = cellClip
            End Using
            If Not m_oIcon Is Nothing Then
                ' For level 2 the icon goes at X+45 and the text at X+70, Y+2. Text is drawn only
                ' when an icon is set, using the grid's default font in black rather than
                ' cellStyle.
                graphics.DrawIcon(m_oIcon, cellBounds.X + 5 + (K_HORIZ_INDENTATION * Me.m_nLevel), cellBounds.Y)
                p = New PointF(cellBounds.X + 30 + (K_HORIZ_INDENTATION * Me.m_nLevel), cellBounds.Y + 2)
                graphics.DrawString(formattedValue.ToString, Me.DataGridView.DefaultCellStyle.Font, Brushes.Black, p)

            End If
        End If
        graphics.Clip = oldClip
        oldClip.Dispose()
    End Sub

End Class
