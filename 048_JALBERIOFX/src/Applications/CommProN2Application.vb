' Commissioning application for N2 that exposes its network profile's protocol profile as the
' N2-specific profile type.
Imports JALBERIO.Common.CommPro
Imports JALBERIO.Common.Network.N2

Namespace JALBERIO.FX.Applications

Public Class CommProN2Application
    Inherits CommissioningApplication
    Implements ICommProN2Application

#Region " Constructors... "

    Sub New(ByVal name As String, ByVal appStream As String, ByVal dispStream As String)

        MyBase.New(name, appStream, dispStream)

    End Sub

#End Region

#Region " Properties... "

    ''' <summary>
    ''' Returns Nothing when there is no network profile.
    ''' </summary>
    ReadOnly Property ProtocolProfile() As IN2FXProfile Implements JALBERIO.Common.CommPro.ICommProN2Application.ProtocolProfile
        Get
            If (Me.NetworkProfile Is Nothing) Then
                Return Nothing
            Else
                ' Requires the network profile to be a Profiles.NetworkProfile and its protocol
                ' profile to implement IN2FXProfile, otherwise CType throws.
                Return CType(CType(Me.NetworkProfile, Profiles.NetworkProfile).ProtocolProfile, IN2FXProfile)
            End If
        End Get
    End Property

#End Region

End Class

End Namespace
