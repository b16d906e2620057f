' Network profile that replaces the base NV and CP collections with the network-specific sets and
' exposes them through typed properties. Callers fill the sets through their Add methods, which
' number each NV or CP by its position.
Namespace JALBERIO.FX.Profiles

    ''' <summary>
    ''' Network profile defenition class.
    ''' </summary>
    Public Class FXNetworkProfile
        Inherits NetworkProfile


#Region " Construction / Destruction "

        ''' <summary>
        ''' The shorter constructors pass empty strings for every text field and zero for both
        ''' heartbeat values.
        ''' </summary>
        Public Sub New()
            Me.New("", "", "", "", "", "")
        End Sub

        Public Sub New(ByVal name As String, ByVal description As String, ByVal programID As String, ByVal nodeSelfDoc As String, ByVal userCPFile As String, ByVal FileTypeIIVersion As String)
            Me.New(name, description, programID, nodeSelfDoc, userCPFile, FileTypeIIVersion, 0, 0)
        End Sub

        Public Sub New(ByVal name As String, ByVal description As String, ByVal programID As String, ByVal nodeSelfDoc As String, ByVal userCPFile As String, ByVal FileTypeIIVersion As String, ByVal SndHrtBt As Integer, ByVal RcvHrtBt As Integer)
            ' The collections are assigned after the base constructor runs, so the typed NVs and
            ' CPs casts hold as long as no other code stores a different set in these fields.
            MyBase.New(name, description, programID, nodeSelfDoc, userCPFile, FileTypeIIVersion, SndHrtBt, RcvHrtBt)
            MyBase.moNVs = New FXNetworkNVs
            MyBase.moCPs = New FXNetworkCPs
        End Sub

#End Region

#Region " Properties "

        ''' <summary>
        ''' Network variables collection of profile
        ''' </summary>
        Public ReadOnly Property NVs() As FXNetworkNVs
            Get
                Return CType(moNVs, FXNetworkNVs)
            End Get
        End Property

        ''' <summary>
        ''' Configuration parameters collection of profile
        ''' </summary>
        Public ReadOnly Property CPs() As FXNetworkCPs
            Get
                Return CType(moCPs, FXNetworkCPs)
            End Get
        End Property

#End Region

    End Class

End Namespace
