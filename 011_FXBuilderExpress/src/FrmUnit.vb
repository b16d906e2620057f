' Lets the user pick one of two measurement systems with radio buttons and returns the choice
' through UnitOfMeasure. The unit passed to the constructor picks the starting button on Load.
' Each change of the metric button rewrites mUnit and resizes the form. OK and Cancel only set
' DialogResult, so mUnit holds the last selection either way, and callers should check the result
' before reading it.
Option Strict On 
Option Explicit On 

Imports JALBERIO.Common.Units

Partial Public Class FrmUnit

    Private Const INFO_TEXT As String = "If US is selected, rounding effects on numeric values could be experienced. The magnitude of rounding is in the order of 0.05%."
    Private mUnit As MeasurementSystem

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Public Sub New(ByVal unit As MeasurementSystem)
        ' MyClass.New runs the parameterless constructor first, so InitializeComponent creates the
        ' controls before mUnit is stored.
        MyClass.New()
        mUnit = unit
    End Sub

    Public ReadOnly Property UnitOfMeasure() As MeasurementSystem
        Get
            Return mUnit
        End Get
    End Property

    Private Sub FrmUnit_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Primary checks the metric button, and any other value checks US. Checking a button here
        ' can raise rdMetric_CheckedChanged, which maps the state back onto mUnit.
        If mUnit = MeasurementSystem.Primary Then
            rdMetric.Checked = True
        Else
            rdUS.Checked = True
        End If
        lblInfo.Text = INFO_TEXT
        pEnableDisableInfo()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub rdMetric_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdMetric.CheckedChanged
        If rdMetric.Checked Then
            mUnit = MeasurementSystem.Primary
        Else
            mUnit = MeasurementSystem.Secondary
        End If
        pEnableDisableInfo()
    End Sub

    ''' <summary>
    ''' The form is 188 high when US is checked and 126 otherwise, with the width fixed at 240.
    ''' </summary>
    Private Sub pEnableDisableInfo()
        If rdUS.Checked Then
            Me.Size = New Size(240, 188)
        Else
            Me.Size = New Size(240, 126)
        End If
    End Sub
End Class
