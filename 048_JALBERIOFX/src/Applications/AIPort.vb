' An analog input port that a simulator can read and write: it always reports the Input direction
' and the AnalogPort type, and it passes its value and signal type through the ISimulable members.
' GetFWContext turns the port into a firmware descriptor, and that descriptor carries the
' expansion addresses only when the XTXP constructor was used. The port also tracks which signal
' types are compatible with it. The list stays Nothing while the port has one fixed type. Update
' creates the list the first time a connected port brings a different FwID, and adds to it after
' that.
Imports JALBERIO.Common.Types
Imports JALBERIO.Common.Types.Signals

Imports JALBERIO.FX.Types
Imports JALBERIO.FX.Types.Signals
Imports JALBERIO.FX.Devices

Namespace JALBERIO.FX.Applications
    Public Class AIPort
        Inherits AnalogPort
        Implements ISimulableInput

#Region " Public properties "

        Public Overrides ReadOnly Property Direction() As JALBERIO.Common.Types.eDirection
            Get
                Return eDirection.Input
            End Get
        End Property
        Public ReadOnly Property IsXTXP() As Boolean Implements ISimulableInput.IsXTXP
            Get
                Return _bIsXTXP
            End Get
        End Property
        Public Overrides ReadOnly Property Type() As ePortType
            Get
                Return ePortType.AnalogPort
            End Get
        End Property

        ' The signal types allowed at that point
        Public ReadOnly Property CompList() As Signals.SignalTypes
            Get
                Return moSignalTypes
            End Get
        End Property

        ' Does this AI have fixed type ?
        Public ReadOnly Property HasFixedType() As Boolean
            Get
                ' True until Update first meets a port whose FwID differs from this port's own,
                ' because the list is created only at that point.
                Return moSignalTypes Is Nothing
            End Get
        End Property

        ''' <summary>
        ''' Stored only here; nothing in this class reads the flag.
        ''' </summary>
        Public Property IsTypeExternallySet() As Boolean
            Get
                Return mbIsExternSet
            End Get
            Set(ByVal Value As Boolean)
                mbIsExternSet = Value
            End Set
        End Property

#End Region

#Region " Public Methods "

        Public Sub New(ByVal name As String, ByVal numCh As Short)
            MyBase.New(name, numCh)
        End Sub
        ''' <summary>
        ''' Passes False for the XTXP flag, so Is_XTXP_SWPort stays false and GetFWContext builds
        ''' the plain descriptor.
        ''' </summary>
        Public Sub New(ByVal name As String, ByVal numCh As Short, ByVal signType As SignalType)
            MyBase.New(name, numCh, signType, False)
        End Sub
        Public Sub New(ByVal name As String, ByVal numCh As Short, ByVal signType As Signals.SignalType, ByVal XTXP_Address As Integer, ByVal channelAddr As Integer)
            ' True is forwarded so the base port's Is_XTXP_SWPort matches the local _bIsXTXP set
            ' below.
            MyBase.New(name, numCh, signType, True)
            _xtxpAddr = XTXP_Address
            _bIsXTXP = True
            _channelAddr = channelAddr
        End Sub

        Public Function GetFWContext() As FWContext Implements ISimulable.GetFWContext

            ' Convert.ToUInt16 throws OverflowException for a negative channel number. CByte also
            ' throws if the stored address is outside 0..255, even on the non-XTXP path where the
            ' address is unused.
            Dim nbNum As UShort = Convert.ToUInt16(MyBase.NumChannel)
            Dim xtxpAddr As Byte = CByte(_xtxpAddr)
            If Not _bIsXTXP Then
                ' The second argument is 0 in both descriptors. Only the XTXP form adds the
                ' expansion address and the channel address.
                Return New FWSignalDesc(nbNum, 0, eDirection.Input, ePortType.AnalogPort)
            Else
                Return New FW_XTXP_SignalDesc(nbNum, 0, eDirection.Input, ePortType.AnalogPort, xtxpAddr, _channelAddr)
            End If

        End Function

        Public Function GetTypeInfo() As JALBERIO.Common.Types.AbstractType Implements ISimulable.GetTypeInfo

            Return SignalType

        End Function

        Public Function GetValue() As JALBERIO.Common.Types.Value Implements ISimulable.GetValue

            Return MyBase.Value

        End Function

        Public Sub SetValue(ByVal val As JALBERIO.Common.Types.Value) Implements ISimulable.SetValue

            MyBase.Value = val

        End Sub

        ''' <summary>
        ''' Example: this port has FwID 3. A port with FwID 3 changes nothing. A port with FwID 5
        ''' creates the list {3, 5}. A later port with FwID 5 and the same direction is found by the
        ''' lookup and is not added twice.
        ''' </summary>
        Public Overloads Sub Update(ByVal port As SWPort)

            Dim sType As SignalType

            If moSignalTypes Is Nothing Then
                If port.SignalType.FwID = Me.SignalType.FwID Then Exit Sub
                moSignalTypes = New SignalTypes
                moSignalTypes.Add(Me.SignalType)
                moSignalTypes.Add(port.SignalType)
            Else
                ' The lookup uses both FwID and direction, so the same FwID with another direction
                ' counts as a new entry.
                sType = moSignalTypes.Item(port.SignalType.FwID, port.SignalType.Direction)
                If sType Is Nothing Then moSignalTypes.Add(port.SignalType)
            End If

        End Sub

#End Region

#Region " Private Fields "

        ''' <summary>
        ''' Nothing means the port has a fixed type. Once created, the list's first entry is this
        ''' port's own signal type.
        ''' </summary>
        Private moSignalTypes As SignalTypes
        Private _bIsXTXP As Boolean = False
        Private _xtxpAddr As Integer
        Private _channelAddr As Integer
        Private mbIsExternSet As Boolean = False

#End Region

    End Class 'AIPort
End Namespace
