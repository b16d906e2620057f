' Tree node for a single device application, labelled "device name - name". When the device has an
' icon, that icon is appended to the shared UIManager image list and the node points at the newly
' added entry. AttachDeviceProfile and AttachHardwareProfile pass the wrapped application's
' profile or device to the ApplicationNode base.
Imports JALBERIO.FX.Common
Imports JALBERIO.FX.Profiles
Imports JALBERIO.FX.Devices
Imports JALBERIO.FX.Applications
Imports JALBERIO.Common.Types

Public Class FXDeviceApplicationNode
  Inherits ApplicationNode

  Private Const DEVICE_APPLICATION_NAME As String = "Device Application"
  Dim _oDeviceApplication As DeviceApplication

  Public Sub New(ByVal deviceApplication As DeviceApplication)
    MyBase.New(deviceApplication.Device.Name & " - " & deviceApplication.Name)
    _oDeviceApplication = deviceApplication

    ' Each node built this way adds the icon to the list again, so its index is the count after
    ' the add minus one. For example, with 30 images already listed, the node gets index 30.
    If _oDeviceApplication.Device.Icon IsNot Nothing Then
      UIManager.ImageList().Images.Add(_oDeviceApplication.Device.Icon)
      Me.ImageIndex = UIManager.ImageList().Images.Count - 1
      Me.SelectedImageIndex = UIManager.ImageList().Images.Count - 1
    End If

  End Sub

  Public Sub New(ByVal deviceApplication As DeviceApplication, ByVal name As String)
    MyBase.New(deviceApplication.Device.Name & " - " & name)
    _oDeviceApplication = deviceApplication

    ' Only this constructor hands the application and this node to the base
    ' CreateDeviceApplication, and it does so before the icon is set.
    MyBase.CreateDeviceApplication(deviceApplication, Me)

    If _oDeviceApplication.Device.Icon IsNot Nothing Then
      UIManager.ImageList().Images.Add(_oDeviceApplication.Device.Icon)
      Me.ImageIndex = UIManager.ImageList().Images.Count - 1
      Me.SelectedImageIndex = UIManager.ImageList().Images.Count - 1
    End If

  End Sub

  Public Sub AttachDeviceProfile()
    MyBase.AttachDeviceProfile(_oDeviceApplication.Profile)
  End Sub

  Public Sub AttachHardwareProfile()
    MyBase.AttachHardwareProfile(_oDeviceApplication.Device)
  End Sub

  Public ReadOnly Property DeviceApplication() As DeviceApplication
    Get
      Return (_oDeviceApplication)
    End Get
  End Property

End Class
