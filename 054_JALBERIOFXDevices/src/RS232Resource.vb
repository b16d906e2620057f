' Describes a serial-port hardware resource. The constructor passes the name and parameter set to
' HwResource, tagged as eResourceType.RS232. Each property fetches one entry from that Parameters
' collection by its key constant when it is read.
#Region " Imports "
Imports JALBERIO.Common.Resources
Imports JALBERIO.Common.Items
Imports JALBERIO.Common.Services
Imports JALBERIO.FX.Common
#End Region

Namespace JALBERIO.FX.Devices

#Region " Classes "
    <Serializable()> _
    Public Class RS232Resource
        Inherits HwResource
#Region " Constructor "
        Sub New(ByVal name As String, ByVal parameters As Parameters)
            MyBase.New(name, parameters, eResourceType.RS232)
        End Sub
#End Region ' Constructor

#Region " Parameters "
        ''' <summary>
        ''' ModemResource takes its ExportID from a parameter, but the serial resource reports the
        ''' constant 3 whatever its parameters hold.
        ''' </summary>
        Public Overrides ReadOnly Property ExportID() As Single
            Get
                Return 3
            End Get
        End Property

        Public Overrides ReadOnly Property BoudRate() As JALBERIO.Common.Services.IParameter
            Get
                Return Me.Parameters(RS232_BAUD_RATE)
            End Get
        End Property

        ''' <summary>
        ''' The four line-setting properties are typed as Parameter, whereas the BoudRate override
        ''' returns the IParameter interface.
        ''' </summary>
        Public ReadOnly Property FlowControl() As Parameter
            Get
                Return Me.Parameters(RS232_FLOW_CONTROL)
            End Get
        End Property

        Public ReadOnly Property StopBits() As Parameter
            Get
                Return Me.Parameters(RS232_STOP_BITS)
            End Get
        End Property

        Public ReadOnly Property DataBits() As Parameter
            Get
                Return Me.Parameters(RS232_DATA_BITS)
            End Get
        End Property

        Public ReadOnly Property Parity() As Parameter
            Get
                Return Me.Parameters(RS232_PARITY)
            End Get
        End Property
#End Region ' Parameters
    End Class
#End Region ' Classes

End Namespace
