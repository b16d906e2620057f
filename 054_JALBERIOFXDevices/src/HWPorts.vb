Namespace JALBERIO.FX.Devices
    ''' <summary>
    ''' Hardware ports of a device, in the order its file lists them.
    ''' </summary>
    <Serializable()> _
    Public Class HWPorts
        Inherits List(Of HWPort)
    End Class
End Namespace
