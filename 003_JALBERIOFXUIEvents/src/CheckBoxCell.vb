' Draws a DataGridView cell as a centred check box whose state comes from the cell's Int32 value,
' with its own enabled and visible flags. ToggleValue flips the value only when the box is both
' visible and enabled, then always asks the grid to repaint the cell. Paint reads the same two
' flags to choose between an empty cell and one of four check box glyphs. Showing or hiding the
' box resets the value to 0.
Option Strict On
Option Explicit On

Imports System.Windows.Forms

Friend Class CheckBoxCell
    Inherits DataGridViewTextBoxCell
    Dim m_bCheckBoxVisible As Boolean
    Dim m_bEnabled As Boolean
    Dim m_bShowSelection As Boolean

    Public Overloads Property ShowSelection() As Boolean
        Get
            Return (m_bShowSelection)
        End Get
        Set(ByVal value As Boolean)
            m_bShowSelection = value
        End Set
    End Property

    Public ReadOnly Property ToggledValue() As Boolean
        Get
            ' CBool maps 0 to False and any other number to True, so a value of 0 gives True here
            ' and a value of 5 gives False.
            Return (Not CBool(Me.Value))
        End Get
    End Property

    Public Shadows Property Enabled() As Boolean
        Get
            Return (m_bEnabled)
        End Get
        Set(ByVal value As Boolean)
            m_bEnabled = value
        End Set
    End Property

    Public Property CheckBoxVisible() As Boolean
        Get
            Return (m_bCheckBoxVisible)
        End Get
        Set(ByVal value As Boolean)
            m_bCheckBoxVisible = value
            ' Any assignment, even one that keeps the same visibility, clears the check back to 0.
            Me.Value = 0
        End Set
    End Property

    Public Sub New()
        Me.ValueType = GetType(Int32) 'Value Type should be Int32 not native Boolean
        m_bCheckBoxVisible = True
        m_bEnabled = True
        m_bShowSelection = False
    End Sub

    Public Sub ToggleValue()
        If (m_bCheckBoxVisible AndAlso m_bEnabled) Then
            Me.Value = ToggledValue
        End If

        ' Repaints even when the flags block the toggle, which needs the cell to sit in a grid
        ' with a valid row index.
        pGetParent().DataGridView.InvalidateCell(Me)
    End Sub

    Private Function pGetParent() As System.Windows.Forms.DataGridViewRow
        Return (Me.DataGridView.Rows(Me.RowIndex))
    End Function

    Protected Overrides Sub Paint(ByVal graphics As System.Drawing.Graphics, ByVal clipBounds As System.Drawing.Rectangle, ByVal cellBounds As System.Drawing.Rectangle, ByVal rowIndex As Integer, ByVal cellState As System.Windows.Forms.DataGridViewElementStates, ByVal value As Object, ByVal formattedValue As Object, ByVal errorText As String, ByVal cellStyle As System.Windows.Forms.DataGridViewCellStyle, ByVal advancedBorderStyle As System.Windows.Forms.DataGridViewAdvancedBorderStyle, ByVal paintParts As System.Windows.Forms.DataGridViewPaintParts)
        Dim w As VisualStyles.CheckBoxState = VisualStyles.CheckBoxState.UncheckedDisabled
        If (m_bCheckBoxVisible) Then
            'Does not paint anything in the background of the cell
            MyBase.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, CObj(""), CObj(""), errorText, cellStyle, advancedBorderStyle, paintParts)
            ' A visible box takes one of four glyph states, from Enabled and from whether the
            ' value is nonzero.
            If (Me.Enabled) Then
                w = VisualStyles.CheckBoxState.UncheckedNormal
                If (CBool(Me.Value)) Then
                    w = VisualStyles.CheckBoxState.CheckedNormal
                End If
            Else
                w = VisualStyles.CheckBoxState.UncheckedDisabled
                If (CBool(Me.Value)) Then
                    w = VisualStyles.CheckBoxState.CheckedDisabled
                End If
            End If

            ' Puts the glyph's top-left corner 7 pixels left of and above the cell centre, so a
            ' cell at X 100 with width 40 gives 100 + 20 - 7 = 113; CInt rounds the Double, so
            ' width 41 gives 113.5, which rounds to even as 114.
            Windows.Forms.CheckBoxRenderer.DrawCheckBox(graphics, New Point(CInt(cellBounds.X + cellBounds.Width / 2 - 7), CInt(cellBounds.Y + cellBounds.Height / 2 - 7)), w)
        Else
            'Paints only background and borders of cell
            MyBase.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, Nothing, Nothing, errorText, cellStyle, advancedBorderStyle, paintParts)
        End If
    End Sub
End Class
