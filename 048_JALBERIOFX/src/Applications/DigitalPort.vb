' Base class for digital ports that forwards the name, channel number, signal type and XTXP flag
' to SWPort, in the same three constructor shapes as AnalogPort.
Imports JALBERIO.Common.Types.Signals

Namespace JALBERIO.FX.Applications
    Public Class DigitalPort
        Inherits SWPort

#Region " Public Methods "

        Public Sub New(ByVal name As String, ByVal numChannel As Short)
            MyBase.New(name, numChannel)
        End Sub
        ''' <summary>
        ''' The signal type given here becomes SWPort.SignalType. The two-argument form leaves it
        ''' Nothing.
        ''' </summary>
        Public Sub New(ByVal name As String, ByVal numCh As Short, ByVal signType As SignalType)
            MyBase.New(name, numCh, signType)
        End Sub
        Public Sub New(ByVal name As String, ByVal numCh As Short, ByVal signType As SignalType, ByVal isXTXP As Boolean)
            MyBase.New(name, numCh, signType, isXTXP)
        End Sub

#End Region


#Region " Private Fields "

        Private mbReverseMode As Boolean

#End Region

    End Class
End Namespace
