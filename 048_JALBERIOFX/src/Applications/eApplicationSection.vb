' Enumerates application sections: the net profile, three device-application parts beneath it,
' Export and ComPro, numbered from zero by default.
Imports JALBERIO.FX.Common
Imports JALBERIO.FX.Devices
Imports JALBERIO.FX.Objects
Imports JALBERIO.FX.Events
Imports JALBERIO.FX.Profiles
Imports JALBERIO.FX.Trends
Imports JALBERIO.FX.AddressBooks

Namespace JALBERIO.FX.Applications
    Public Enum eApplicationSection
        NetProfile
        NetProfile_DeviceApps_Basic
        NetProfile_DeviceApps_DevProfile
        NetProfile_DeviceApps_DevProfObject
        Export
        ComPro
    End Enum
End Namespace
