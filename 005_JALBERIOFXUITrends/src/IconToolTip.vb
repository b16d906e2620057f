' Shows tooltips with one fixed icon to the left of the text. The constructor turns on owner
' drawing, so the Popup handler first sizes the box to fit the icon and the Draw handler then
' paints the background, icon and text into that area.
Imports System.Windows.Forms

Public Class IconToolTip
    Inherits ToolTip

    Private Const TOOL_TIP_MARGIN As Integer = 4

    Private _Icon As Icon

    Sub New(ByVal icon As Icon)
        _Icon = icon
        Me.AutoPopDelay = 5000
        Me.InitialDelay = 500
        Me.OwnerDraw = True
        Me.ReshowDelay = 10
    End Sub

    Private Sub IconToolTip_Popup(ByVal sender As Object, ByVal e As System.Windows.Forms.PopupEventArgs) Handles Me.Popup
        Dim newWidth As Integer = e.ToolTipSize.Width + _Icon.Width + TOOL_TIP_MARGIN
        ' Height comes from the icon alone and replaces the text height: text measuring 100x16
        ' with a 16x16 icon gives a 120x20 box.
        Dim newHeight As Integer = _Icon.Height + TOOL_TIP_MARGIN

        e.ToolTipSize = New Size(newWidth, newHeight)
    End Sub

    Private Sub IconToolTip_Draw(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawToolTipEventArgs) Handles Me.Draw
        Dim newRectX As Integer = 2
        ' Half of this leftover height centres the text vertically: with a bounds height of 20 and
        ' a font height of 13, the text starts 3 pixels down.
        Dim newRectY As Integer = e.Bounds.Height - e.Font.Height

        e.DrawBackground()

        e.Graphics.DrawIcon(_Icon, (e.Bounds.X + newRectX), (e.Bounds.Y + newRectX))
        Using textBrush As New SolidBrush(Me.ForeColor)
            e.Graphics.DrawString(e.ToolTipText, e.Font, textBrush, _
            (e.Bounds.X + _Icon.Width + newRectX), (e.Bounds.Y + (newRectY \ 2)))
        End Using
    End Sub
End Class
