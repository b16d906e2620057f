' Provides an owner-drawn, drop-down-only combo box whose entries can show an icon before their
' text, and the item type that carries that icon. Each ImageComboBoxItem wraps either a BaseItem
' or a State, and its ToString supplies the drawn text. The shadowed SelectedItem setter lets
' callers select an entry by passing the wrapped object instead of the item itself.
Imports JALBERIO.FX.Trends
Imports JALBERIO.Common.Types

Public Class ImageComboBox
    Inherits ComboBox

    Public Sub New()
        Me.DrawMode = Windows.Forms.DrawMode.OwnerDrawFixed
        Me.DropDownStyle = ComboBoxStyle.DropDownList
    End Sub

    Protected Overrides Sub OnDrawItem(ByVal e As System.Windows.Forms.DrawItemEventArgs)
        e.DrawBackground()
        e.DrawFocusRectangle()

        Dim Offset As Integer
        Dim Bounds As Rectangle = e.Bounds
        ' An index of -1 means there is no list entry to draw, so only the background and focus
        ' rectangle are painted.
        If e.Index <> -1 Then
            If TypeOf Items(e.Index) Is ImageComboBoxItem Then
                Dim myItem As ImageComboBoxItem = DirectCast(Items(e.Index), ImageComboBoxItem)
                Dim ico As Icon = myItem.Icon
                If ico IsNot Nothing Then
                    ' Offset stays 0 when the item has no icon, so the text then starts at the
                    ' left edge; with a 16-pixel icon the text starts 16 pixels in.
                    Offset = ico.Width
                    e.Graphics.DrawIcon(myItem.Icon, Bounds.Left, Bounds.Top)
                End If
                Using textBrush As New SolidBrush(e.ForeColor)
                    e.Graphics.DrawString(myItem.ToString, e.Font, textBrush, Bounds.Left + Offset, Bounds.Top)
                End Using
            Else
                Using textBrush As New SolidBrush(e.ForeColor)
                    e.Graphics.DrawString(Items(e.Index).ToString(), e.Font, textBrush, e.Bounds.Left, e.Bounds.Top)
                End Using
            End If

            ' The base call runs only after the custom painting, so any DrawItem handlers draw on
            ' top of it.
            MyBase.OnDrawItem(e)
        End If
    End Sub

    Public Overloads Property SelectedItem() As Object
        Get
            Return MyBase.SelectedItem
        End Get
        Set(ByVal value As Object)
            ' Matches by reference against either the wrapped item or the state. Every list entry
            ' must be an ImageComboBoxItem. If several match, the last one wins; if none match,
            ' the selection is unchanged. Nothing clears the selection, as on a plain ComboBox.
            If value Is Nothing Then MyBase.SelectedItem = Nothing
            For Each item As Object In Items
                Dim i As ImageComboBoxItem = CType(item, ImageComboBoxItem)
                If value IsNot Nothing AndAlso (i.BaseItem Is value Or i.State Is value) Then
                    MyBase.SelectedItem = item
                End If
            Next
        End Set
    End Property
End Class

''' <summary>
''' Wraps either a BaseItem or a State with an icon, depending on which constructor is used. The
''' other reference stays Nothing.
''' </summary>
Public Class ImageComboBoxItem
    Private _baseItem As JALBERIO.FX.Common.BaseItem
    Private _state As State

    Private _ico As Icon

    Public Sub New(ByVal baseItem As JALBERIO.FX.Common.BaseItem, ByVal ico As Icon)
        MyBase.New()
        _baseItem = baseItem
        _ico = ico
    End Sub

    Public Sub New(ByVal state As State, ByVal ico As Icon)
        MyBase.New()
        _state = state
        _ico = ico
    End Sub

    ''' <summary>
    ''' BaseItem is checked first, then State. If the object that was passed was Nothing, the text
    ''' falls back to the type name.
    ''' </summary>
    Public Overrides Function ToString() As String
        If _baseItem IsNot Nothing Then
            Return _baseItem.CompleteName
        ElseIf _state IsNot Nothing Then
            Return _state.Name
        End If

        Return MyBase.ToString()
    End Function

    Public ReadOnly Property Icon() As Icon
        Get
            Return _ico
        End Get
    End Property

    Public ReadOnly Property BaseItem() As JALBERIO.FX.Common.BaseItem
        Get
            Return _baseItem
        End Get
    End Property

    Public ReadOnly Property [State]() As State
        Get
            Return _state
        End Get
    End Property
End Class
