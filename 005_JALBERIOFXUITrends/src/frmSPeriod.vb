Imports System.Windows.Forms
Public Class frmSPeriod
    ''' <summary>
    ''' Sample period value
    ''' </summary>
    ''' <remarks></remarks>
    Private _Value As Integer

    ''' <summary>
    ''' initVal must lie within minVal..maxVal, because NumericUpDown throws when Value is set
    ''' outside its range.
    ''' </summary>
    Public Sub New(ByVal initVal As Integer, ByVal minVal As Integer, ByVal maxVal As Integer)

        ' 此為設計工具所需的呼叫。
        InitializeComponent()

        ' 在 InitializeComponent() 呼叫之後加入任何初始設定。
        lblRange.Text = "Valid Range: " & minVal & Space(1) & Chr(247) & Space(1) & maxVal
        With udSPeriod
            .Maximum = maxVal
            .Minimum = minVal
            .Value = initVal
            ' Selects the whole number so that typing replaces it.
            .Select(0, .Value.ToString().Length)
        End With
    End Sub

    ''' <summary>
    ''' The event handler for handle key press.
    ''' Only numeric key code will be accepted
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub frmSPeriod_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles udSPeriod.KeyPress
        ' A digit is accepted only while the value, less any selected part, has fewer digits than
        ' Maximum, and backspace (code 8) always passes. For example, with Maximum 1440 the value
        ' 120 accepts another digit but 1200 does not, unless it is selected to be typed over.
        If Not (udSPeriod.Value.ToString.Length - DirectCast(udSPeriod.Controls(1), TextBox).SelectionLength < udSPeriod.Maximum.ToString.Length AndAlso System.Char.IsDigit(e.KeyChar)) AndAlso Asc(e.KeyChar) <> 8 Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' _Value is set only here, so after Cancel, Value stays 0.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        _Value = CInt(udSPeriod.Value)
        Me.Close()
    End Sub

    Public ReadOnly Property Value() As Integer
        Get
            Return _Value
        End Get
    End Property
End Class
