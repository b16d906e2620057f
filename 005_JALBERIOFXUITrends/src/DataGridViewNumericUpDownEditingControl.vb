''' <summary>
''' Hosts a NumericUpDown as the in-cell editor of a DataGridView. It reports edits to the grid
''' through a single dirty notification per edit: typed digits, backspace and value changes made
''' while focused all go through _NotifyDataGridViewOfValueChange. That method sets _valueChanged so
''' later edits don't notify again, and the grid clears the flag through EditingControlValueChanged.
''' EditingControlDataGridView must be assigned before the control paints or is edited, because
''' OnPaint and the notify method both dereference the stored grid. The inner text box is reached as
''' Controls(1) for selection handling.
''' </summary>
Public Class DataGridViewNumericUpDownEditingControl
    Inherits NumericUpDown
    Implements IDataGridViewEditingControl

#Region " Members "

    ''' <summary>
    ''' Owning grid, assigned through EditingControlDataGridView. It supplies the border colour in
    ''' OnPaint and receives NotifyCurrentCellDirty.
    ''' </summary>
    Private _dataGridView As DataGridView
    Private _rowIndex As Integer
    ''' <summary>
    ''' Guards the dirty notification so it fires once until the grid resets this flag through
    ''' EditingControlValueChanged.
    ''' </summary>
    Private _valueChanged As Boolean

#End Region

#Region " Methods "

    Protected Overrides Sub OnValueChanged(ByVal e As System.EventArgs)
        MyBase.OnValueChanged(e)
        ' Only changes made while the editor has focus count as user edits. Values the grid
        ' assigns while loading the cell therefore do not mark it dirty.
        If Me.Focused Then
            _NotifyDataGridViewOfValueChange()
        End If
    End Sub

    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        MyBase.OnKeyPress(e)

        ' For example, Maximum 255 is three characters, so digits are accepted while the text, less
        ' any selected part, is shorter than three. Minus signs, separators and letters are always refused.
        Dim acceptableKey As Boolean = False

        ' Rule is:
        '   If value, less the selected text, has fewer digits than number of characters in greatest allowed, accept numbers
        '   Backspaces are always accepted
        If Text.Length - DirectCast(Controls(1), TextBox).SelectionLength < Maximum.ToString().Length AndAlso Char.IsDigit(e.KeyChar) Then
            acceptableKey = True
        ElseIf Asc(e.KeyChar) = 8 Then
            acceptableKey = True
        End If

        If acceptableKey Then
            _NotifyDataGridViewOfValueChange()
        Else
            ' Marking the event handled stops the character reaching the inner text box, so
            ' refused keys never change the text.
            e.Handled = True
        End If
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        With e.Graphics
            ' Each child control (spin buttons and text box) gets a 4-pixel frame in the grid's
            ' background colour, which blends their edges into the grid.
            Using borderPen As New Pen(_dataGridView.BackgroundColor, 4)
                For Each ctrl As Control In Me.Controls
                    .DrawRectangle(borderPen, New Rectangle(ctrl.Location, ctrl.Size))
                Next
            End Using
        End With
    End Sub

    Public Sub ApplyCellStyleToEditingControl(ByVal dataGridViewCellStyle As System.Windows.Forms.DataGridViewCellStyle) Implements System.Windows.Forms.IDataGridViewEditingControl.ApplyCellStyleToEditingControl
        With Me
            .Font = dataGridViewCellStyle.Font
            .BackColor = dataGridViewCellStyle.BackColor
            .ForeColor = dataGridViewCellStyle.ForeColor
            ' Alignment is always centred, whatever alignment the cell style carries.
            .TextAlign = HorizontalAlignment.Center
        End With
    End Sub

    Public Function GetEditingControlFormattedValue(ByVal context As System.Windows.Forms.DataGridViewDataErrorContexts) As Object Implements System.Windows.Forms.IDataGridViewEditingControl.GetEditingControlFormattedValue
        ' UserEdit is saved here and restored in Finally, so the context-dependent setting lasts
        ' only for this read. For example, a Display context gives UserEdit False and a Formatting
        ' context gives True.
        Dim oldValue As Boolean = UserEdit
        Try
            'Prevents selecting the text from the start when user clicks in a different part of the text
            UserEdit = ((context And DataGridViewDataErrorContexts.Display) = 0)
            Return Value.ToString
        Finally
            UserEdit = oldValue
        End Try
    End Function

    Public Sub PrepareEditingControlForEdit(ByVal selectAll As Boolean) Implements System.Windows.Forms.IDataGridViewEditingControl.PrepareEditingControlForEdit
        Dim innerTextBox As TextBox = DirectCast(Controls(1), TextBox) 'Refers to Controls(1) = inner edit textbox
        If innerTextBox IsNot Nothing Then
            If selectAll Then
                innerTextBox.SelectAll()
            Else
                ' Without selectAll, the caret is placed after the last character instead of
                ' selecting the text.
                innerTextBox.SelectionStart = innerTextBox.Text.Length
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shared by OnKeyPress and OnValueChanged, so typing and spinning within one edit produce a
    ''' single NotifyCurrentCellDirty call.
    ''' </summary>
    Private Sub _NotifyDataGridViewOfValueChange()
        If Not _valueChanged Then
            _valueChanged = True
            _dataGridView.NotifyCurrentCellDirty(True)
        End If
    End Sub

#End Region

#Region " Properties "

    Public Property EditingControlDataGridView() As System.Windows.Forms.DataGridView Implements System.Windows.Forms.IDataGridViewEditingControl.EditingControlDataGridView
        Get
            Return _dataGridView
        End Get
        Set(ByVal dgv As System.Windows.Forms.DataGridView)
            _dataGridView = dgv
        End Set
    End Property

    Public Property EditingControlFormattedValue() As Object Implements System.Windows.Forms.IDataGridViewEditingControl.EditingControlFormattedValue
        Get
            ' Reads with the Formatting context, which sets UserEdit to True for the duration of
            ' the read.
            Return GetEditingControlFormattedValue(DataGridViewDataErrorContexts.Formatting)
        End Get
        Set(ByVal value As Object)
            ' Assigns Text rather than Value, so the number comes from the string form the grid
            ' supplies.
            Text = value.ToString
        End Set
    End Property

    Public Property EditingControlRowIndex() As Integer Implements System.Windows.Forms.IDataGridViewEditingControl.EditingControlRowIndex
        Get
            Return _rowIndex
        End Get
        Set(ByVal rowIndex As Integer)
            _rowIndex = rowIndex
        End Set
    End Property

    Public Property EditingControlValueChanged() As Boolean Implements System.Windows.Forms.IDataGridViewEditingControl.EditingControlValueChanged
        Get
            Return _valueChanged
        End Get
        Set(ByVal valChanged As Boolean)
            _valueChanged = valChanged
        End Set
    End Property

    Public Function EditingControlWantsInputKey(ByVal keyData As System.Windows.Forms.Keys, ByVal dataGridViewWantsInputKey As Boolean) As Boolean Implements System.Windows.Forms.IDataGridViewEditingControl.EditingControlWantsInputKey
        ' Returns True for every key, so the editor keeps arrows and other keys instead of letting
        ' the grid use them for navigation.
        Return True
    End Function

    Public ReadOnly Property EditingPanelCursor() As System.Windows.Forms.Cursor Implements System.Windows.Forms.IDataGridViewEditingControl.EditingPanelCursor
        Get
            Return Cursors.Default
        End Get
    End Property

    Public ReadOnly Property RepositionEditingControlOnValueChange() As Boolean Implements System.Windows.Forms.IDataGridViewEditingControl.RepositionEditingControlOnValueChange
        Get
            ' Asks the grid to re-place the editing control whenever its value changes.
            Return True
        End Get
    End Property

#End Region

End Class
