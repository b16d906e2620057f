Imports System.Xml
Imports JALBERIO.FX.Profiles

Namespace JALBERIO.FX.Applications

    ''' <summary>
    ''' Links the network profile items of an application to the device items its Connections
    ''' element names.
    ''' </summary>
    Public Interface IConnectionManager
        Sub Build(ByVal netProfile As NetworkProfile, ByVal devApps As DeviceApplications, ByVal el As XmlElement)
    End Interface

End Namespace
