' List entry for a software port that shows the port name and keeps the port for the SWPort
' property. By default the icon marks the port's direction; the second constructor uses an index
' the caller chooses.
Imports JALBERIO.FX.Applications

Public Class SWPortListItem
    Inherits Windows.Forms.ListViewItem
    '----------------------------------------------------------------
    '   Declare the local variables:
    '----------------------------------------------------------------
    Private moSWPort As SWPort

    '----------------------------------------------------------------
    '   Define the constructor:
    '----------------------------------------------------------------
    Public Sub New(ByVal swPort As SWPort)
        'set local var to parameters given
        moSWPort = swPort

        Me.Text = swPort.Name

        ' Input gives 19 and any other port type gives 20, the same pair SimulableListItem uses
        ' for software ports.
        If moSWPort.Type = ePortType.Input Then
            Me.ImageIndex = 19
        Else
            Me.ImageIndex = 20
        End If
    End Sub

    Public Sub New(ByVal swPort As SWPort, ByVal imageIndex As Integer)
        'set local var to parameters given
        moSWPort = swPort
        Me.Text = swPort.Name
        ' The supplied index is applied regardless of the port type.
        Me.ImageIndex = imageIndex
    End Sub

    '----------------------------------------------------------------
    '   Define the read-only properties:
    '----------------------------------------------------------------
    Public ReadOnly Property SWPort() As SWPort
        Get
            Return moSWPort
        End Get
    End Property

End Class
