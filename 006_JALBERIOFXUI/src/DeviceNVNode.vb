' Tree node for a device network variable, labelled with its name and kept both as the base item
' and as a typed field.
Imports System.Windows.Forms
Imports JALBERIO.FX.Profiles


Public Class DeviceNVnode
		Inherits BaseItemNode
		Private moDeviceNV As DeviceNV


    Public Sub New(ByVal DeviceNV As DeviceNV)
        MyBase.New(DeviceNV)
        MyBase.Text = DeviceNV.Name
        ' Input variables start with image 12, and every other direction, Output included, gets
        ' 13; RefreshIcon may change this later.
        If (DeviceNV.Direction = JALBERIO.Common.Items.eDirection.Input) Then

            MyBase.ImageIndex = 12
            MyBase.SelectedImageIndex = 12

        Else

            MyBase.ImageIndex = 13
            MyBase.SelectedImageIndex = 13

        End If

        moDeviceNV = DeviceNV

    End Sub

    Public Sub New(ByVal DeviceNV As DeviceNV, ByVal imageIndex As Integer)
        MyBase.New(DeviceNV)
        MyBase.Text = DeviceNV.Name
        ' Both branches set the caller's index, so direction plays no part in this constructor.
        If (DeviceNV.Direction = JALBERIO.Common.Items.eDirection.Input) Then

            MyBase.ImageIndex = imageIndex
            MyBase.SelectedImageIndex = imageIndex

        Else

            MyBase.ImageIndex = imageIndex
            MyBase.SelectedImageIndex = imageIndex

        End If

        moDeviceNV = DeviceNV

    End Sub

    Public ReadOnly Property DeviceNV() As JALBERIO.FX.Profiles.DeviceNV
        Get
            Return moDeviceNV
        End Get
    End Property

End Class
