Imports System.Reflection

Public Class FrmAbout

    Public Sub New()
        MyBase.New()

        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Runs once when the form loads and fills the caption and both labels, so their designer text
    ''' is replaced before the dialog is shown.
    ''' </summary>
    Private Sub FrmAbout_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' This is the assembly holding this form, not necessarily the started executable.
        Dim assemblyAbout As [Assembly] = [Assembly].GetExecutingAssembly()
        Dim fileVersion As String = String.Format("{0}{1}{2}{3}{4}", _
                                                  CType(assemblyAbout.GetName.Version.Major, String), _
                                                   ".", _
                                                   CType(assemblyAbout.GetName.Version.Minor, String), _
                                                   ".", _
                                                   CType(assemblyAbout.GetName.Version.Build, String))
        Me.Text = String.Format("{0}{1}", _
                                "About ", _
                                "FX Builder Express")
        lblTitle.Text = "FX Builder Express"
        ' With that version, the label reads "Version: 2.1.5".
        lblVersion.Text = String.Format("{0}{1}", _
                              "Version: ", _
                              fileVersion)
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' Closing only ends the dialog; it changes no settings.
        Me.Close()
    End Sub
End Class
