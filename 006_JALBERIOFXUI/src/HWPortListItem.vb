' List entry for a hardware port that shows the port name and keeps the port for the HWPort
' property. By default the icon marks the port's direction; the second constructor uses an index
' the caller chooses.
Imports JALBERIO.FX.Common
Imports JALBERIO.FX.Devices

Public Class HWPortListItem
    Inherits Windows.Forms.ListViewItem
    '----------------------------------------------------------------
    '   Declare the local variables:
    '----------------------------------------------------------------
    Private moHWPort As HWPort

    '----------------------------------------------------------------
    '   Define the constructor:
    '----------------------------------------------------------------
    Public Sub New(ByVal oHWPort As HWPort)
        'set local var to parameters given
        moHWPort = oHWPort
        Me.Text = oHWPort.Name

        ' Only Input gets 28; any other port type, not just outputs, gets 29.
        If oHWPort.Type = ePortType.Input Then
            Me.ImageIndex = 28
        Else
            Me.ImageIndex = 29
        End If
    End Sub

    Public Sub New(ByVal oHWPort As HWPort, ByVal imageIndex As Integer)
        'set local var to parameters given
        moHWPort = oHWPort
        Me.Text = oHWPort.Name
        ' The supplied index is used as given, with no check against the port type.
        Me.ImageIndex = imageIndex
    End Sub

    '----------------------------------------------------------------
    '   Define the read-only properties:
    '----------------------------------------------------------------
    Public ReadOnly Property HWPort() As HWPort
        Get
            Return moHWPort
        End Get
    End Property

End Class
