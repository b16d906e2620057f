' Tree node for a network application. On construction it adds one FXDeviceApplicationNode child
' for each of the application's device applications. The Attach methods forward each device
' application's profile or device to the ApplicationNode base, in collection order.
Imports JALBERIO.FX.Common
Imports JALBERIO.FX.Applications
Imports JALBERIO.Common.Types

Public Class FXNetworkApplicationNode
  Inherits ApplicationNode

  Private moApplication As Application

  Public Sub New(ByVal application As Application)
    MyBase.new(application.Name)
    moApplication = application
    pCreateApplication(Me)
  End Sub

  Public Sub New(ByVal application As Application, ByVal Name As String)
    MyBase.new(Name)
    moApplication = application
    pCreateApplication(Me)
  End Sub

  Public Sub AttachDeviceProfile()
    Dim oDevApp As DeviceApplication

    For Each oDevApp In moApplication.DeviceApplications
      MyBase.AttachDeviceProfile(oDevApp.Profile)
    Next
  End Sub

  Public Sub AttachHardwareProfile()
    Dim oDevApp As DeviceApplication

    For Each oDevApp In moApplication.DeviceApplications
      MyBase.AttachHardwareProfile(oDevApp.Device)
    Next
  End Sub

  Public ReadOnly Property NetworkApplication() As Application
    Get
      Return (moApplication)
    End Get
  End Property

  ''' <summary>
  ''' The children follow the order of DeviceApplications. An empty collection leaves the node with
  ''' no children, and the Attach methods then do nothing.
  ''' </summary>
  Private Sub pCreateApplication(ByVal applicationNode As TreeNode)
    Dim oDevApp As DeviceApplication

    For Each oDevApp In moApplication.DeviceApplications
      applicationNode.Nodes.Add(New FXDeviceApplicationNode(oDevApp))
    Next
  End Sub

End Class
