' Tree node for a device configuration property, labelled with its name. The default image 14 is
' the same one RefreshIcon gives a connected, typed, non-mandatory property. The second
' constructor takes the image from the caller.
Imports System.Windows.Forms
Imports JALBERIO.FX.Profiles

Public Class DeviceCPNode

    Inherits BaseItemNode
    Private moDeviceCP As DeviceCP

    Public Sub New(ByVal devCP As DeviceCP)
        MyBase.New(devCP)
        MyBase.Text = devCP.Name

        MyBase.ImageIndex = 14
        MyBase.SelectedImageIndex = 14
        moDeviceCP = devCP

    End Sub

    Public Sub New(ByVal devCP As DeviceCP, ByVal imageIndex As Integer)
        MyBase.New(devCP)
        MyBase.Text = devCP.Name

        MyBase.ImageIndex = imageIndex
        MyBase.SelectedImageIndex = imageIndex
        moDeviceCP = devCP

    End Sub

    Public ReadOnly Property DeviceCP() As JALBERIO.FX.Profiles.DeviceCP
        Get
            Return moDeviceCP
        End Get
    End Property
End Class
