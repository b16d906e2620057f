Imports JALBERIO.Common

Namespace JALBERIO.FX.Devices
    ''' <summary>
    ''' Device builder of the .apd loaders: reads the device an application names from the device
    ''' folder of the open XML database.
    ''' </summary>
    Public Class ApdDeviceBuilder
        Inherits XmlDeviceBuilder

        Public Sub New()
            MyBase.New(DBConnections.GetInstance().DevicesPath)
        End Sub
    End Class

    ''' <summary>
    ''' Device builder of the .apx loaders; the devices come from the same database folder.
    ''' </summary>
    Public Class ApxDeviceBuilder
        Inherits XmlDeviceBuilder

        Public Sub New()
            MyBase.New(DBConnections.GetInstance().DevicesPath)
        End Sub
    End Class
End Namespace
