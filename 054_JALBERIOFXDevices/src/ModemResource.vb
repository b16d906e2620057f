' Exposes a modem's configuration as a serializable hardware resource. The constructor hands the
' name and parameter set to HwResource, tagged as eResourceType.Modem. Each property then looks up
' one entry of that Parameters collection by its key constant. The class keeps no fields of its
' own, so every getter reads the collection at call time, and the IModemResource members come from
' the same collection as the HwResource overrides.
#Region " Imports "
Imports JALBERIO.Common.Resources
Imports JALBERIO.Common.Items
Imports JALBERIO.Common.Services
Imports JALBERIO.FX.Common
#End Region

Namespace JALBERIO.FX.Devices

#Region " Classes "
    <Serializable()> _
    Public Class ModemResource
        Inherits HwResource
        Implements JALBERIO.Common.Resources.IModemResource

#Region " Constructor "
        Sub New(ByVal name As String, ByVal parameters As Parameters)
            MyBase.New(name, parameters, eResourceType.Modem)
        End Sub
#End Region ' Constructor

#Region " Parameters "
        ''' <summary>
        ''' The export ID is not a fixed number here. It is the single-precision value of the
        ''' modem-type parameter, so changing that entry changes what ExportID reports. ModemType
        ''' below returns the same entry as a whole parameter.
        ''' </summary>
        Public Overrides ReadOnly Property ExportID() As Single
            Get
                Return Me.Parameters(MODEM_TYPE).SingleValue
            End Get
        End Property

        ''' <summary>
        ''' Returns the parameter object itself rather than its value, so callers work with it
        ''' through IParameter.
        ''' </summary>
        Public Overrides ReadOnly Property BoudRate() As JALBERIO.Common.Services.IParameter
            Get
                Return Me.Parameters(MODEM_BAUD_RATE)
            End Get
        End Property

        ''' <summary>
        ''' These IModemResource members each map one interface property onto one key of the shared
        ''' collection and add no logic of their own.
        ''' </summary>
        Public ReadOnly Property ModemType() As JALBERIO.Common.Services.IParameter Implements JALBERIO.Common.Resources.IModemResource.ModemType
            Get
                Return Me.Parameters(MODEM_TYPE)
            End Get
        End Property

        Public ReadOnly Property Dial() As JALBERIO.Common.Services.IParameter Implements JALBERIO.Common.Resources.IModemResource.Dial
            Get
                Return Me.Parameters(MODEM_DIAL)
            End Get
        End Property

        Public ReadOnly Property RingNumbers() As JALBERIO.Common.Services.IParameter Implements JALBERIO.Common.Resources.IModemResource.RingNumbers
            Get
                Return Me.Parameters(MODEM_RING_NUMBERS)
            End Get
        End Property

        Public ReadOnly Property NumberOfRetries() As JALBERIO.Common.Services.IParameter Implements JALBERIO.Common.Resources.IModemResource.NumberOfRetries
            Get
                Return Me.Parameters(MODEM_NUMBERS_OF_RETRIES)
            End Get
        End Property

        Public ReadOnly Property AutoBaud() As JALBERIO.Common.Services.IParameter Implements JALBERIO.Common.Resources.IModemResource.AutoBaud
            Get
                Return Me.Parameters(MODEM_AUTO_BAUD)
            End Get
        End Property

        Public ReadOnly Property InitString() As JALBERIO.Common.Services.IParameter Implements JALBERIO.Common.Resources.IModemResource.InitString
            Get
                Return Me.Parameters(MODEM_INIT_STRING)
            End Get
        End Property

        Public ReadOnly Property CardPin() As JALBERIO.Common.Services.IParameter Implements JALBERIO.Common.Resources.IModemResource.CardPin
            Get
                Return Me.Parameters(MODEM_CARD_PIN)
            End Get
        End Property
#End Region ' Parameters

    End Class
#End Region ' Classes

End Namespace
