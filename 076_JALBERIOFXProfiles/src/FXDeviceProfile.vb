' Device profile whose NV and CP collections are the device-specific sets, so the typed NVs and
' CPs properties can cast the base fields.
Namespace JALBERIO.FX.Profiles

    ''' <summary>
    ''' Device Profile defention class.
    ''' </summary>
    Public Class FXDeviceProfile
        Inherits DeviceProfile

#Region " Construction / Destruction "

        ''' <summary>
        ''' The base constructor runs first, then both collections are replaced; the casts in NVs
        ''' and CPs depend on these two assignments.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            MyBase.moNVs = New FXDeviceNVs
            MyBase.moCPs = New FXDeviceCPs
        End Sub

#End Region


#Region " Methods "

        ''' <summary>
        ''' Get Network Variables 
        ''' </summary>
        Public ReadOnly Property NVs() As FXDeviceNVs
            Get
                Return CType(moNVs, FXDeviceNVs)
            End Get
        End Property


        ''' <summary>
        ''' Get Communication Parameters.
        ''' </summary>
        Public ReadOnly Property CPs() As FXDeviceCPs
            Get
                Return CType(moCPs, FXDeviceCPs)
            End Get
        End Property

#End Region

#Region " Helper Functions "
#End Region

    End Class

End Namespace
