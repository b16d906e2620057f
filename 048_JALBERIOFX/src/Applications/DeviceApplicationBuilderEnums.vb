Imports JALBERIO.FX.Types
Imports JALBERIO.FX.Devices
Imports JALBERIO.FX.Objects
Imports JALBERIO.FX.Events
Imports JALBERIO.FX.Profiles
Imports JALBERIO.FX.Common

Namespace JALBERIO.FX.Applications
    Public Enum eDeviceApplicationSection
        Device
        DeviceProfile
        DeviceProfileObject
    End Enum

    ''' <summary>
    ''' The scope whose objects a builder reads; its value is the index the object keys start from.
    ''' </summary>
    Public Enum eScope
        Physical = 1
    End Enum

    ''' <summary>
    ''' Loading stages, mostly in Start, Loading and Stop groups. SimDeviceApplicationBuilder's
    ''' ApplicationLoading event carries one of these with a percentage.
    ''' </summary>
    Public Enum eLoadingState
        StartLoading
        StartLoadingDeviceInfo
        LoadingDeviceInfo
        StopLoadingDeviceInfo
        StartLoadingDeviceProfile
        LoadingDeviceProfile
        StopLoadingDeviceProfile
        StartLoadingObjects
        LoadingObjects
        StopLoadingObjects
        StartLoadingConnections
        LoadingConnections
        StopLoadingConnections
        StartLoadingPorts
        LoadingPorts
        StopLoadingPorts
        StopLoading
    End Enum
End Namespace
