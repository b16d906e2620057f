' Application node for one device application. Both constructors store the application, set image
' 27 and then fill the object children through CreateDeviceApplication. The stored application
' lets the parameterless attach methods pass its profile or device to the base class.
Imports JALBERIO.FX.Applications
Imports JALBERIO.FX.Profiles
Imports System.Windows.Forms
Imports JALBERIO.FX.Devices

Public Class DeviceApplicationNode
    Inherits ApplicationNode

    Private Const DEVICE_APPLICATION_NAME As String = "Device Application"
    Private moDeviceApplication As DeviceApplication


    Public Sub New(ByVal deviceApplication As DeviceApplication)

        ' The label joins the device name and a fixed suffix, so a device named Pump gives
        ' "Pump-Device Application".
        MyBase.New(deviceApplication.Device.Name & "-" & DEVICE_APPLICATION_NAME)

        Me.ImageIndex = 27
        Me.SelectedImageIndex = 27

        moDeviceApplication = deviceApplication

        MyBase.CreateDeviceApplication(deviceApplication, Me)

    End Sub

    Public Sub New(ByVal deviceApplication As DeviceApplication, ByVal name As String)

        MyBase.New(name)

        Me.ImageIndex = 27
        Me.SelectedImageIndex = 27

        moDeviceApplication = deviceApplication

        MyBase.CreateDeviceApplication(deviceApplication, Me)

    End Sub

    Public Sub AttachDeviceProfile()

        MyBase.AttachDeviceProfile(moDeviceApplication.Profile)

    End Sub

    Public Sub AttachHardwareProfile()
        MyBase.AttachHardwareProfile(moDeviceApplication.Device)
    End Sub

    Public ReadOnly Property DeviceApplication() As DeviceApplication
        Get
            Return moDeviceApplication
        End Get
    End Property

End Class
