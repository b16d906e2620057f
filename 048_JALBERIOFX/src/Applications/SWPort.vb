' Abstract base class for software ports. On top of BasePort's name and channel, it holds a signal
' type, a current value, a key assigned after construction and an XTXP flag. Builders create a
' port and then call SetKey, which is Friend and so reachable only within the assembly.
' ResetToDefault refills the value from the signal type.
Imports JALBERIO.Common.Types
Imports JALBERIO.Common.Types.Signals
Imports JALBERIO.FX.Types.Signals

Namespace JALBERIO.FX.Applications
    Public MustInherit Class SWPort
        Inherits BasePort

        Public Sub New(ByVal name As String, ByVal numChannel As Short)
            MyBase.New(name, numChannel)
        End Sub

        ''' <summary>
        ''' This overload and the two-argument one leave the signal type Nothing, so ResetToDefault
        ''' does nothing until SignalType is set.
        ''' </summary>
        Public Sub New(ByVal name As String, ByVal direction As eDirection, ByVal numChannel As Short)
            MyBase.New(name, direction, numChannel)
        End Sub

        Public Sub New(ByVal name As String, ByVal numChannel As Short, ByVal signType As Signals.SignalType)
            MyBase.New(name, numChannel)
            moSignalType = signType
        End Sub
        ''' <summary>
        ''' Only this overload can set the XTXP flag. All the others leave it False.
        ''' </summary>
        Public Sub New(ByVal name As String, ByVal numChannel As Short, ByVal signType As Signals.SignalType, ByVal isXTXP As Boolean)
            MyBase.New(name, numChannel)
            moSignalType = signType
            mbIsXTXP = isXTXP
        End Sub

        Public Property Value() As JALBERIO.Common.Types.Value
            Get
                Return moValue
            End Get
            Set(ByVal Value As JALBERIO.Common.Types.Value)
                moValue = Value
            End Set
        End Property

        Public Property SignalType() As Signals.SignalType
            Get
                Return moSignalType
            End Get
            Set(ByVal Value As Signals.SignalType)
                moSignalType = Value
            End Set
        End Property

        Public ReadOnly Property Key() As String
            Get
                Return msKey
            End Get
        End Property

        Public ReadOnly Property Is_XTXP_SWPort() As Boolean
            Get
                Return mbIsXTXP
            End Get
        End Property

        Public Sub ResetToDefault()
            ' Without a signal type the current value is left as it is, not cleared.
            If Not moSignalType Is Nothing Then
                moValue = moSignalType.GetDefault()
            End If
        End Sub

        ''' <summary>
        ''' The key is set after construction; PortBuilder forms it from the owning object's key
        ''' plus a "\P" or "\Pxt" suffix.
        ''' </summary>
        Friend Sub SetKey(ByVal key As String)
            msKey = key
        End Sub

        Private moSignalType As Signals.SignalType
        Private moValue As JALBERIO.Common.Types.Value
        Private msKey As String
        Private mbIsXTXP As Boolean

    End Class
End Namespace
