''' <summary>
'''  Class that wraps network application in order to
''' enable its display in the navigator tree.
''' </summary>
Partial Public Class NetworkApplicationNode
	Inherits JALBERIO.FX.UI.ApplicationNode

	''' <summary>
	''' Set only in the constructor, before the sub tree is built, so every child node comes from
	''' this application.
	''' </summary>
	Private moApplication As JALBERIO.FX.Applications.Application

	Public Sub New(ByVal application As JALBERIO.FX.Applications.Application)
		' The node text is the application name, read before the field is assigned, so a Nothing
		' application fails here.
		MyBase.New(application.Name)
		moApplication = application
		' Must follow the assignment above, because pCreateApplication enumerates
		' moApplication.DeviceApplications.
		pCreateApplication(Me)
	End Sub

	''' <remarks>         *M:AttachDeviceProfile ; Sub</remarks>
	''' <MetaDataID>{8d053e12-aa27-4b6a-8e7f-47fedc3c91d0}</MetaDataID>
	Public Sub AttachDeviceProfile()
		' Attaches profiles in DeviceApplications order. Does nothing when there are no device
		' applications.
		For Each oDeviceApplication As JALBERIO.FX.Applications.DeviceApplication In moApplication.DeviceApplications
			'															*C:AttachDeviceProfile ; Call Method AttachDeviceProfile(JALBERIO.FX.Profiles.DeviceProfile) ; Function
			AttachDeviceProfile(oDeviceApplication.Profile)
		Next
	End Sub

	''' <remarks>         *M:AttachHardwareProfile ; Sub</remarks>
	''' <MetaDataID>{1df2d7fc-115b-406c-9178-ec8b9c2113d8}</MetaDataID>
	Public Sub AttachHardwareProfile()
		' Same walk as AttachDeviceProfile, but passes each device application's Device.
		For Each oDeviceApplication As JALBERIO.FX.Applications.DeviceApplication In moApplication.DeviceApplications
			'																*R:AttachHardwareProfile ; Read Property Device ; Class[JALBERIO.FX.Applications.DeviceApplication] Structure[D14C6D96-2C95-4792-8F15-834E2DCD08B1]
			'															*C:AttachHardwareProfile ; Call Method AttachHardwareProfile(JALBERIO.FX.Devices.Device) ; Function
			AttachHardwareProfile(oDeviceApplication.Device)
		Next
	End Sub

	''' <value>         *M:NetworkApplication ; Property([Get],Public)</value>
	''' <remarks>         *M:get_NetworkApplication ; Function</remarks>
	''' <MetaDataID>{18ae0a5d-2cbf-40d6-aa88-9f66fa85f404}</MetaDataID>
	Public ReadOnly Property NetworkApplication() As JALBERIO.FX.Applications.Application
		Get
			Return moApplication
		End Get
	End Property

	''' <summary>
	''' Creates the network application sub tree
	''' A network application consists of a collection
	''' of DeviceApplications
	''' </summary>
	''' <MetaDataID>{bae8a1d8-87f0-43b5-9b5d-528dfa2c1e58}</MetaDataID>
	Private Sub pCreateApplication(ByVal applicationNode As System.Windows.Forms.TreeNode)
		'															*R:pCreateApplication ; Read Class[JALBERIO.FX.Applications.Application] ; Property DeviceApplications ; Cardinality 1..* ; JALBERIO.FX.Applications.DeviceApplications
		For Each oDeviceApplication As JALBERIO.FX.Applications.DeviceApplication In moApplication.DeviceApplications
			'																	*C:pCreateApplication ; Create JALBERIO.FX.UI.DeviceApplicationNode ; Class
			applicationNode.Nodes.Add(New DeviceApplicationNode(oDeviceApplication))
		Next
	End Sub
End Class
