Imports JALBERIO.Common.Types
Imports JALBERIO.Common.AddressBook
Imports JALBERIO.FX.Profiles

Namespace JALBERIO.FX.Applications

    ''' <summary>
    ''' An FX application read from an application file: its device applications, network profile,
    ''' header, address book and controller database areas.
    ''' </summary>
    <Serializable()> _
    Public Class Application
        Inherits BaseApplication

#Region " Private Fields "
        Private msName As String
        Private moDeviceApplications As New DeviceApplications
        Private moNetworkProfile As NetworkProfile
        Private moHeader As ApplicationHeader
        Private moAddressBook As IAddressBook
        Private moCDBAreas As CDBAreas
#End Region

        Public Sub New(ByVal name As String)
            msName = name
        End Sub

#Region " Properties "

        Public ReadOnly Property Name() As String
            Get
                Return msName
            End Get
        End Property

        Public ReadOnly Property DeviceApplications() As DeviceApplications
            Get
                Return moDeviceApplications
            End Get
        End Property

        Public ReadOnly Property NetworkProfile() As NetworkProfile
            Get
                Return moNetworkProfile
            End Get
        End Property

        Public ReadOnly Property Header() As ApplicationHeader
            Get
                Return moHeader
            End Get
        End Property

        Public ReadOnly Property AddressBook() As IAddressBook
            Get
                Return moAddressBook
            End Get
        End Property

        ''' <summary>
        ''' Nothing until the export areas are loaded.
        ''' </summary>
        Public ReadOnly Property CDBAreas() As CDBAreas
            Get
                Return moCDBAreas
            End Get
        End Property

        ''' <summary>
        ''' The database layout follows the device applications: a single controller is a
        ''' stand-alone database, a controller with slaves a distributed one, and an application
        ''' with no device yet has none.
        ''' </summary>
        Public ReadOnly Property CDBFormat() As eCDBApplicationFormat
            Get
                If moDeviceApplications.Count = 0 Then
                    Return eCDBApplicationFormat.Unknown
                ElseIf moDeviceApplications.Count = 1 Then
                    Return eCDBApplicationFormat.Standalone
                Else
                    Return eCDBApplicationFormat.DISTRIBUTED
                End If
            End Get
        End Property

#End Region

#Region " Methods "

        Public Sub LoadProfile(ByVal profile As NetworkProfile)
            moNetworkProfile = profile
        End Sub

        Public Sub LoadHeader(ByVal headerInfo As ApplicationHeader)
            moHeader = headerInfo
        End Sub

        Public Sub LoadAddressBook(ByVal addressBook As IAddressBook)
            moAddressBook = addressBook
        End Sub

        Public Sub LoadCDBAreas(ByVal areas As CDBAreas)
            moCDBAreas = areas
        End Sub

#End Region

    End Class

End Namespace
