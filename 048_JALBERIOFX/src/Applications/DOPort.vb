Imports JALBERIO.FX.Common

Namespace JALBERIO.FX.Applications

    ''' <summary>
    ''' Digital output port. The simulator writes its computed value into it through UpdateValue.
    ''' </summary>
    Public Class DOPort
        Inherits DigitalPort
        Implements ISimulableOutput
#Region "Members"
        ''' <summary>
        ''' Only the constructor that takes an XTXP address sets this. It decides which descriptor
        ''' GetFWContext returns.
        ''' </summary>
        Private _bIsXTXP As Boolean = False
        Private _xtxpAddr As Integer
        Private _channelAddr As Integer
        Private _isCounter As Boolean
#End Region

        ''' <summary>
        ''' Creates a new DOPort object, 
        ''' grouping the base DigitalPort data components
        ''' together with a specific DI direction,
        ''' and setting the <see cref="SignalType">SignalType</see> 
        ''' to the default BinaryOut with no accociated type.
        ''' </summary>
        ''' <param name="name">The name of the DOPort object to create.</param>
        ''' <param name="numCh">The number of DOPort object to create.</param>
        Public Sub New(ByVal name As String, ByVal numCh As Short)
            MyBase.New(name, numCh)
        End Sub

        ''' <summary>
        ''' Created a new DOPort object first grouping the <see cref="JALBERIO.FX.Common.Port">Port</see> 
        ''' information with a specific direction, then setting the <see cref="SignalType">SignalType</see> 
        ''' with the provided arguments.
        ''' </summary>
        ''' <param name="name">The name of the new port.</param>
        ''' <param name="numCh">The quantity of ports.</param>
        ''' <param name="signType">The substypes of the binary output; see also <see cref="JALBERIO.Common.Types.Signals.BinarySignalSubtypes">BinarySignalSubtypes</see>.</param>
        Public Sub New(ByVal name As String, ByVal numCh As Short, ByVal signType As JALBERIO.Common.Types.Signals.SignalType)
            MyBase.New(name, numCh, signType, False)
        End Sub
        ''' <summary>
        ''' Created a new DOPort object first grouping the <see cref="JALBERIO.FX.Common.Port">Port</see> 
        ''' information with a specific direction, then setting the <see cref="SignalType">SignalType</see> 
        ''' with the provided arguments.
        ''' </summary>
        ''' <param name="name">The name of the new port.</param>
        ''' <param name="numCh">The quantity of ports.</param>
        ''' <param name="signType">The substypes of the binary output; see also <see cref="JALBERIO.Common.Types.Signals.BinarySignalSubtypes">BinarySignalSubtypes</see>.</param>
        Public Sub New(ByVal name As String, ByVal numCh As Short, ByVal signType As JALBERIO.Common.Types.Signals.SignalType, ByVal XTXP_Address As Integer, ByVal channelAddr As Integer)
            ' Only this constructor passes True as the last base argument, and it also stores the
            ' XTXP and channel addresses.
            MyBase.New(name, numCh, signType, True)
            _xtxpAddr = XTXP_Address
            _bIsXTXP = True
            _channelAddr = channelAddr
        End Sub
        ''' <summary>Returns the direction because is an output.</summary>
        ''' <value><c>Direct.Output</c>.</value>
        ''' <remarks>Read only; the direction of a DOPort object is always an output.</remarks>
        Public Overrides ReadOnly Property Direction() As JALBERIO.Common.Types.eDirection
            Get
                Return JALBERIO.Common.Types.eDirection.Output
            End Get
        End Property

        ''' <summary>Returns the application port type of a digital port.</summary>
        ''' <value><c>ePortType.DIPort</c>.</value>
        Public Overloads Overrides ReadOnly Property Type() As Global.JALBERIO.FX.Applications.ePortType
            Get
                Return ePortType.DIPort
            End Get
        End Property

        ''' <summary>
        ''' Both conversions run before the branch. NumChannel must lie in 0..65535 and the XTXP
        ''' address in 0..255, or an OverflowException is thrown. Without an XTXP address the stored
        ''' value stays 0.
        ''' </summary>
        Public Function GetFWContext() As FWContext Implements ISimulableOutput.GetFWContext
            Dim numCh As UShort = Convert.ToUInt16(MyBase.NumChannel)
            Dim xtxpAddr As Byte = CByte(_xtxpAddr)
            If Not _bIsXTXP Then
                ' The direction is Output and the second descriptor argument is always 0.
                Return New FWSignalDesc(numCh, 0, JALBERIO.Common.Types.eDirection.Output, ePortType.DIPort)
            Else
                Return New FW_XTXP_SignalDesc(numCh, 0, JALBERIO.Common.Types.eDirection.Output, ePortType.DIPort, xtxpAddr, _channelAddr)
            End If
        End Function

        Public Function GetTypeInfo() As JALBERIO.Common.Types.AbstractType Implements ISimulableOutput.GetTypeInfo
            Return Me.SignalType
        End Function

        Public Function GetValue() As JALBERIO.Common.Types.Value Implements ISimulableOutput.GetValue
            Return Me.Value
        End Function

        ''' <summary>
        ''' The simulated output replaces the held value with no check against the signal type.
        ''' </summary>
        Public Sub UpdateValue(ByVal value As JALBERIO.Common.Types.Value) Implements ISimulableOutput.UpdateValue
            Me.Value = value
        End Sub
    End Class
End Namespace
