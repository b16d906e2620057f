' Application used for commissioning. It carries the application and display export strings given
' at construction, plus a token that friend code sets later. It forwards the base network profile,
' CDB format and protocol profile through the ICommissioningApplication interface. ProtocolProfile
' returns Nothing instead of failing when no network profile is set.
Imports JALBERIO.FX.Profiles
Imports JALBERIO.Common.Network
Imports JALBERIO.Common.Types
Imports JALBERIO.Common.CommPro

Namespace JALBERIO.FX.Applications

Public Class CommissioningApplication
    Inherits Application
    Implements ICommissioningApplication


#Region " Constructors... "

    ''' <summary>
    ''' Both stream strings are stored as given, with no checks, and stay fixed for the object's
    ''' lifetime.
    ''' </summary>
    Sub New(ByVal name As String, ByVal appStream As String, ByVal dispStream As String)

        MyBase.New(name)
        Me._sApplicationStream = appStream
        Me._sDisplayStream = dispStream

    End Sub

#End Region

#Region " Properties... "

    Private _sApplicationStream As String
    ReadOnly Property ApplicationExport() As String Implements ICommissioningApplication.ApplicationExport
        Get
            Return _sApplicationStream
        End Get
    End Property

    Private _sDisplayStream As String
    ReadOnly Property DisplayExport() As String Implements ICommissioningApplication.DisplayExport
        Get
            Return _sDisplayStream
        End Get
    End Property

    ''' <summary>
    ''' This and CDBFormat only pass the base class values through so that the interface members can
    ''' map to them.
    ''' </summary>
    ReadOnly Property NetworkProfile() As INetworkProfile Implements ICommissioningApplication.NetworkProfile
        Get
            Return MyBase.NetworkProfile
        End Get
    End Property

    ReadOnly Property CDBFormat() As eCDBApplicationFormat Implements ICommissioningApplication.CDBFormat
        Get
            Return MyBase.CDBFormat
        End Get
    End Property

    ''' <summary>
    ''' Guards against a missing network profile, because the base profile is otherwise
    ''' dereferenced.
    ''' </summary>
    ReadOnly Property ProtocolProfile() As JALBERIO.Common.Network.IProtocolProfile Implements JALBERIO.Common.CommPro.ICommissioningApplication.ProtocolProfile
        Get
            If (MyBase.NetworkProfile Is Nothing) Then
                Return Nothing
            Else
                Return MyBase.NetworkProfile.ProtocolProfile
            End If
        End Get
    End Property

    ''' <summary>
    ''' The token stays Nothing until SetToken is called.
    ''' </summary>
    Private _token As String
    ReadOnly Property ApplicationToken() As String Implements JALBERIO.Common.CommPro.ICommissioningApplication.ApplicationToken
        Get
            Return Me._token
        End Get
    End Property

    ''' <summary>
    ''' Friend, so only code inside this assembly can assign the token. It can be replaced on each
    ''' call.
    ''' </summary>
    Friend Sub SetToken(ByVal token As String)
        Me._token = token
    End Sub

#End Region

End Class

End Namespace
