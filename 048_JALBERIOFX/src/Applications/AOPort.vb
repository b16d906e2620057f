Imports JALBERIO.Common.Types

Imports JALBERIO.FX.Types
Imports JALBERIO.FX.Devices

Namespace JALBERIO.FX.Applications
    ''' <summary>
    ''' Analog output port. Its value is pushed in through UpdateValue.
    ''' </summary>
    Public Class AOPort
        Inherits AnalogPort
        Implements ISimulableOutput

        ''' <summary>
        ''' Leaves the signal type and the expansion flag to whatever the base constructor with two
        ''' arguments sets, and leaves _bIsXTXP False.
        ''' </summary>
        Public Sub New(ByVal name As String, ByVal numCh As Short)
            MyBase.New(name, numCh)
        End Sub
        Public Sub New(ByVal name As String, ByVal numCh As Short, ByVal signType As Signals.SignalType)
            ' Passes False where the expansion constructor passes True, so the base treats this as
            ' an on-board port.
            MyBase.New(name, numCh, signType, False)
        End Sub
        ''' <summary>
        ''' Marks both this port and the base as expansion ports.
        ''' </summary>
        Public Sub New(ByVal name As String, ByVal numCh As Short, ByVal signType As Signals.SignalType, ByVal XTXP_Address As Integer, ByVal channelAddr As Integer)
            MyBase.New(name, numCh, signType, True)
            ' Not range-checked here; an address outside 0–255 only throws later, when
            ' GetFWContext converts it.
            _xtxpAddr = XTXP_Address
            _bIsXTXP = True
            _channelAddr = channelAddr
        End Sub

        Public Overrides ReadOnly Property Direction() As JALBERIO.Common.Types.eDirection
            Get
                Return eDirection.Output
            End Get
        End Property

        Public Overrides ReadOnly Property Type() As ePortType
            Get
                Return ePortType.AnalogPort
            End Get
        End Property
        ''' <summary>
        ''' Builds a fresh descriptor on each call, picking its kind by _bIsXTXP; direction and port
        ''' type are fixed to Output and AnalogPort.
        ''' </summary>
        Public Function GetFWContext() As FWContext Implements Devices.ISimulableOutput.GetFWContext

            ' Both conversions run even for on-board ports. A negative channel or an address
            ' outside 0–255 throws OverflowException.
            Dim nbNum As UShort = Convert.ToUInt16(MyBase.NumChannel)
            Dim xtxpAddr As Byte = CByte(_xtxpAddr)
            If Not _bIsXTXP Then
                ' The on-board descriptor carries only the channel number, so the converted
                ' address is discarded.
                Return New FWSignalDesc(nbNum, 0, eDirection.Output, ePortType.AnalogPort)
            Else
                ' The expansion descriptor adds the byte address, and _channelAddr is passed
                ' unconverted.
                Return New FW_XTXP_SignalDesc(nbNum, 0, eDirection.Output, ePortType.AnalogPort, xtxpAddr, _channelAddr)
            End If

        End Function

        Public Function GetTypeInfo() As JALBERIO.Common.Types.AbstractType Implements Devices.ISimulableOutput.GetTypeInfo

            Return SignalType

        End Function

        Public Function GetValue() As JALBERIO.Common.Types.Value Implements Devices.ISimulableOutput.GetValue

            ' Reads the same base Value that UpdateValue writes, so it returns the last pushed
            ' value.
            Return MyBase.Value

        End Function

        Public Sub UpdateValue(ByVal oVal As JALBERIO.Common.Types.Value) Implements Devices.ISimulableOutput.UpdateValue

            ' Stores the value without any check against SignalType.
            MyBase.Value = oVal

        End Sub

#Region " Private Fields "

        ''' <summary>
        ''' Only the five-argument constructor sets this True.
        ''' </summary>
        Private _bIsXTXP As Boolean = False
        Private _xtxpAddr As Integer
        Private _channelAddr As Integer

#End Region

    End Class
End Namespace
