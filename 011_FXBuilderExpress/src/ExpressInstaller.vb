Imports System.ComponentModel
Imports System.Collections
Imports System.Configuration.Install
Imports JALBERIO.Catalogue.CatalogueManager

''' <summary>
''' RunInstaller(True) lets the setup's custom action find and run this installer.
''' </summary>
<RunInstaller(True)> _
Public Class ExpressInstaller
    Inherits Installer

    Private components As System.ComponentModel.IContainer

    Public Sub New()
        MyBase.New()

        'This call is required by the Designer.
        InitializeComponent()

        'Add initialization code after the call to InitializeComponent

    End Sub

    'Installer overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
    End Sub

    ''' <summary>
    ''' Context.Parameters holds the custom action arguments; a missing "targetdir" key gives
    ''' Nothing.
    ''' </summary>
    Public Overrides Sub Install(ByVal stateSaver As System.Collections.IDictionary)
        Dim catalogueService As New CatalogueUpdater
        ' Base Install runs nested installers and fills stateSaver for rollback and uninstall.
        MyBase.Install(stateSaver)

        'Get the Folder where Fx-Builder was installed in the first place
        Dim strInstallationFolder As String = Context.Parameters("targetdir")

    End Sub
End Class
