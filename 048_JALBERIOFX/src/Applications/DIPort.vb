Imports JALBERIO.FX.Common

Namespace JALBERIO.FX.Applications

    ''' <summary>
    ''' Digital input port fed by the simulator. It reports its channel and signal type and holds
    ''' the value written into it.
    ''' </summary>
    Public Class DIPort
        Inherits DigitalPort
        Implements ISimulableInput
#Region "Members"
        ''' <summary>
        ''' Only the constructor that takes an XTXP address sets this. It decides which descriptor
        ''' GetFWContext returns.
        ''' </summary>
        Private _bIsXTXP As Boolean = False
        Private _xtxpAddr As Integer
        Private _channelAddr As Integer
#End Region
        ''' <summary>
        ''' Creates a new DIPort object, 
        ''' grouping the base DigitalPort data components
        ''' together with a specific DI direction,
        ''' and setting the <see cref="SignalType">SignalType</see> 
        ''' to the default BinaryIn with no accociated type.
        ''' </summary>
        ''' <param name="name">The name of the DIPort object to create.</param>
        ''' <param name="numCh">The number of DIPort object to create.</param>
        Public Sub New(ByVal name As String, ByVal numCh As Short)
            MyBase.New(name, numCh)
        End Sub

        ''' <summary>
        ''' Created a new DIPort object first grouping the <see cref="JALBERIO.FX.Common.Port">Port</see> 
        ''' information with a specific digital direction, then setting the <see cref="SignalType">SignalType</see> 
        ''' with the provided arguments.
        ''' </summary>
        ''' <param name="name">The name of the new port.</param>
        ''' <param name="numCh">The quantity of ports.</param>
        ''' <param name="signType">The substypes of the binary input; see also <see cref="JALBERIO.Common.Types.Signals.BinarySignalSubtypes">BinarySignalSubtypes</see>.</param>
        Public Sub New(ByVal name As String, ByVal numCh As Short, ByVal signType As JALBERIO.Common.Types.Signals.SignalType)
            MyBase.New(name, numCh, signType, False)
        End Sub
        ''' <summary>
        ''' Created a new DIPort object first grouping the <see cref="JALBERIO.FX.Common.Port">Port</see> 
        ''' information with a specific direction, then setting the <see cref="SignalType">SignalType</see> 
        ''' with the provided arguments.
        ''' </summary>
        ''' <param name="name">The name of the new port.</param>
        ''' <param name="numCh">The quantity of ports.</param>
        ''' <param name="signType">The substypes of the binary input; see also <see cref="JALBERIO.Common.Types.Signals.BinarySignalSubtypes">BinarySignalSubtypes</see>.</param>
        Public Sub New(ByVal name As String, ByVal numCh As Short, ByVal signType As JALBERIO.Common.Types.Signals.SignalType, ByVal XTXP_Address As Integer, ByVal channelAddr As Integer)
            ' Only this constructor passes True as the last base argument, and it also stores the
            ' XTXP and channel addresses.
            MyBase.New(name, numCh, signType, True)
            _xtxpAddr = XTXP_Address
            _bIsXTXP = True
            _channelAddr = channelAddr
        End Sub

        ''' <summary>Returns the direction because is an input.</summary>
        ''' <value><c>Direct.Input</c>.</value>
        Public Overrides ReadOnly Property Direction() As JALBERIO.Common.Types.eDirection
            Get
                Return JALBERIO.Common.Types.eDirection.Input
            End Get
        End Property

        ''' <summary>Returns the application port type because is a digital input port.</summary>
        ''' <value><c>ePortType.DIPort</c>.</value>
        Public Overloads Overrides ReadOnly Property Type() As Global.JALBERIO.FX.Applications.ePortType
            Get
                Return ePortType.DIPort
            End Get
        End Property

        ''' <summary>
        ''' Both conversions run before the branch. NumChannel must lie in 0..65535 and the XTXP
        ''' address in 0..255, or an OverflowException is thrown. Without an XTXP address the stored
        ''' value stays 0, so only the channel can fail.
        ''' </summary>
        Public Function GetFWContext() As FWContext Implements ISimulableInput.GetFWContext
            Dim numCh As UShort = Convert.ToUInt16(MyBase.NumChannel)
            Dim xtxpAddr As Byte = CByte(_xtxpAddr)
            If Not _bIsXTXP Then
                ' The second descriptor argument is always 0 here.
                Return New FWSignalDesc(numCh, 0, JALBERIO.Common.Types.eDirection.Input, ePortType.DIPort)
            Else
                Return New FW_XTXP_SignalDesc(numCh, 0, JALBERIO.Common.Types.eDirection.Input, ePortType.DIPort, xtxpAddr, _channelAddr)
            End If
        End Function

        Public Function GetTypeInfo() As JALBERIO.Common.Types.AbstractType Implements ISimulableInput.GetTypeInfo
            Return Me.SignalType
        End Function

        Public Function GetValue() As JALBERIO.Common.Types.Value Implements ISimulableInput.GetValue
            Return Me.Value
        End Function

        ''' <summary>
        ''' This overwrites the held value and does not check it against the signal type.
        ''' </summary>
        Public Sub SetValue(ByVal val As JALBERIO.Common.Types.Value) Implements ISimulableInput.SetValue
            Me.Value = val
        End Sub
    End Class
End Namespace
