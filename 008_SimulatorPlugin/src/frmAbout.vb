''' <summary>
''' Keeps this form hidden from COM clients even when the assembly is COM-visible.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> _
Public Class FrmAbout

    Private Sub FrmAbout_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Executing Assembly
        Dim objExecutingAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
        ' Version
        Dim strVersion As String = "Beta "

        ' Read version for the executing assembly, nicely format it and put it into a label
        strVersion += String.Format("{0}{1}{2}{3}{4}", objExecutingAssembly.GetName().Version.Major.ToString, ".", _
            objExecutingAssembly.GetName().Version.Minor.ToString, ".", objExecutingAssembly.GetName().Version.Build.ToString)

        ' Set the title of the dialog
        Me.Text = String.Format("{0}{1}", "About ", objExecutingAssembly.GetName().Name)
        ' Set the title of the label
        Me.lblTitle.Text = objExecutingAssembly.GetName().Name
        ' Put the version of assembly into version label
        Me.lblVersion.Text = String.Format("{0}{1}", "Version: ", strVersion)
        ' Put the product description into the description label
        Me.lblDescription.Text = String.Format("{0}{1}", "Description: ", "")

    End Sub

End Class
