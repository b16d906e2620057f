' Base class for analog ports that adds no state of its own. It forwards the same three
' constructor shapes to SWPort, and its four-argument form passes the XTXP flag on.
Imports JALBERIO.Common.Types.Signals

Namespace JALBERIO.FX.Applications
    Public Class AnalogPort
        Inherits SWPort

        Public Sub New(ByVal name As String, ByVal numChannel As Short)
            MyBase.New(name, numChannel)
        End Sub
        Public Sub New(ByVal name As String, ByVal numChannel As Short, ByVal signType As SignalType)
            MyBase.New(name, numChannel, signType)
        End Sub
        ''' <summary>
        ''' isXTXP ends up in SWPort.Is_XTXP_SWPort. AIPort's XTXP constructor relies on this path.
        ''' </summary>
        Public Sub New(ByVal name As String, ByVal numChannel As Short, ByVal signType As SignalType, ByVal isXTXP As Boolean)
            MyBase.New(name, numChannel, signType, isXTXP)
        End Sub
    End Class
End Namespace
