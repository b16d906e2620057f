' Extends the commissioning application contract with a byte-array export and read-only access to
' the device applications.
Imports JALBERIO.Common.Items
Imports JALBERIO.FX.Devices

Namespace JALBERIO.FX.Applications.Interfaces
	Public Interface ICommProBACnetApplication : Inherits JALBERIO.Common.CommPro.ICommissioningApplication
		Function ApplicationExportByteStream() As Byte()
		ReadOnly Property DeviceApplications() As DeviceApplications
	End Interface
End Namespace
