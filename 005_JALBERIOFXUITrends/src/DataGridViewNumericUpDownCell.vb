''' <summary>
''' Sample period cell: edited with DataGridViewNumericUpDownEditingControl between Minimum and Maximum.
''' </summary>
Public Class DataGridViewNumericUpDownCell
    Inherits DataGridViewTextBoxCell

    Private _minimum As Decimal = 0
    Private _maximum As Decimal = 100

    Public Property Minimum() As Decimal
        Get
            Return _minimum
        End Get
        Set(ByVal value As Decimal)
            _minimum = value
        End Set
    End Property

    Public Property Maximum() As Decimal
        Get
            Return _maximum
        End Get
        Set(ByVal value As Decimal)
            _maximum = value
        End Set
    End Property

    Public Overrides ReadOnly Property EditType() As Type
        Get
            Return GetType(DataGridViewNumericUpDownEditingControl)
        End Get
    End Property

    Public Overrides ReadOnly Property ValueType() As Type
        Get
            Return GetType(Integer)
        End Get
    End Property

    ''' <summary>
    ''' The editor takes the cell's bounds; a value outside them is brought inside.
    ''' </summary>
    Public Overrides Sub InitializeEditingControl(ByVal rowIndex As Integer, ByVal initialFormattedValue As Object, ByVal dataGridViewCellStyle As DataGridViewCellStyle)
        ' Mono's text box cell puts its own text box in place of the editor made from EditType; there
        ' the grid prepares the editor itself after this call.
        If Type.GetType("Mono.Runtime") Is Nothing Then MyBase.InitializeEditingControl(rowIndex, initialFormattedValue, dataGridViewCellStyle)
        Dim editor As DataGridViewNumericUpDownEditingControl = CType(DataGridView.EditingControl, DataGridViewNumericUpDownEditingControl)
        editor.Minimum = _minimum
        editor.Maximum = _maximum
        editor.Value = Math.Min(_maximum, Math.Max(_minimum, CDec(If(Value, _minimum))))
    End Sub

    Public Overrides Function Clone() As Object
        Dim cell As DataGridViewNumericUpDownCell = CType(MyBase.Clone(), DataGridViewNumericUpDownCell)
        cell.Minimum = _minimum
        cell.Maximum = _maximum
        Return cell
    End Function

End Class
