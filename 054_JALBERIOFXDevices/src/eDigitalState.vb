Namespace JALBERIO.FX.Devices
    ''' <summary>
    ''' State values of the digital signal.
    ''' </summary>
    Public Enum eDigitalState
        DigitalOff = 0
        DigitalOn = 1
    End Enum
End Namespace
