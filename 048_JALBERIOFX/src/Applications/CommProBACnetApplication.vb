' Commissioning application exposed through the BACnet interface. It keeps an APD file name that
' friend code assigns after construction. It returns the application export converted from its hex
' string to bytes, and re-exposes the inherited device applications through the interface.
Imports JALBERIO.FX.Profiles
Imports JALBERIO.Common.Network
Imports JALBERIO.Common.Types
Imports JALBERIO.Common.CommPro
Imports JALBERIO.FX.Applications.Interfaces

Namespace JALBERIO.FX.Applications

Friend Class CommProBACnetApplication
    Inherits CommissioningApplication
    Implements ICommProBACnetApplication


#Region " Constructors... "

    Sub New(ByVal name As String, ByVal appStream As String, ByVal dispStream As String)

        MyBase.New(name, appStream, dispStream)

    End Sub

#End Region

#Region " Methods... "

    ''' <summary>
    ''' Until this is called, ApdFileName returns Nothing.
    ''' </summary>
    Friend Sub SetFileName(ByVal fileName As String)
        Me._apdFileName = fileName
    End Sub

    Function ApplicationExportByteStream() As Byte() Implements ICommProBACnetApplication.ApplicationExportByteStream

        ' The inherited ApplicationExport is a hex string. ExportManager.HexToByte turns it into
        ' the byte array the interface expects.
        Return ExportManager.HexToByte(MyBase.ApplicationExport)

    End Function

#End Region

#Region " Properties... "

    Private _apdFileName As String
    ReadOnly Property ApdFileName() As String
        Get
            Return Me._apdFileName
        End Get
    End Property

    ''' <summary>
    ''' Shadows hides the base member so that the interface can map to it, and it simply returns the
    ''' base collection.
    ''' </summary>
    Shadows ReadOnly Property DeviceApplications() As DeviceApplications Implements ICommProBACnetApplication.DeviceApplications
        Get
            Return MyBase.DeviceApplications
        End Get
    End Property

#End Region

End Class

End Namespace
