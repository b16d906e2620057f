Imports JALBERIO.FX.Types

Namespace JALBERIO.FX.Profiles

    ''' <summary>
    ''' The class defines the Application Profile Object Network Variable Input for FX (without attached FB)
    ''' </summary>
    Public Class NVI
        Inherits NetworkNV
        Implements ISource
        ''' <summary>
        ''' Receive-heartbeat flag; this class only stores it.
        ''' </summary>
        Private mbRcvHrtBeat As Boolean

#Region " Constructors "

        ''' <summary>
        ''' Initializes a new instance of the class
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Initializes a new instance of the class
        ''' </summary>
        ''' <param name="Name">Name of the variable</param>
        Public Sub New(ByVal Name As String)
            MyBase.New(Name)
        End Sub

        ''' <summary>
        ''' Initializes a new instance of the class
        ''' </summary>
        ''' <param name="name">Name of the variable</param>
        ''' <param name="type">Variable type</param>
        Public Sub New(ByVal name As String, ByVal type As VariableType)
            MyBase.New(name, type)
        End Sub

        ''' <summary>
        ''' Initializes a new instance of the class
        ''' </summary>
        ''' <param name="name">Name of the variable</param>
        ''' <param name="type">Variable type</param>
        ''' <param name="visible">Is tunneled through the network</param>
        ''' <param name="mandatory">Is optional element</param>
        Public Sub New(ByVal name As String, ByVal type As VariableType, ByVal visible As Boolean, ByVal mandatory As Boolean)
            MyBase.New(name, type, visible, mandatory)
        End Sub

        ''' <summary>
        ''' Initializes a new instance of the class
        ''' </summary>
        ''' <param name="name">Name of the variable</param>
        ''' <param name="type">Variable type</param>
        ''' <param name="visible">Is tunneled through the network</param>
        ''' <param name="mandatory">Is optional element</param>
        ''' <param name="selfDoc">Self documentation string of the NV</param>
        Public Sub New(ByVal name As String, ByVal type As VariableType, ByVal visible As Boolean, ByVal mandatory As Boolean, ByVal selfDoc As String)
            MyBase.New(name, type, visible, mandatory, selfDoc)
        End Sub

#End Region

#Region " Properties "

        ''' <summary>
        ''' Get the tunneling config table for this NVI object. It needs to be implemented by f-blocks which support tunneling.
        ''' </summary>
        Public Overrides ReadOnly Property ConfigTable() As String
            Get
                ' The tunneling table is always built for the In direction.
                Return MyBase.CreateConfigTable(False, eDirection.In)
            End Get
        End Property

        ''' <summary>
        ''' Get the SNVT descriptor table of the NVI object.
        ''' </summary>
        Public Overrides ReadOnly Property SNVTDescTable() As String
            Get
                ' The descriptor is keyed by the variable type's index and always uses the In
                ' direction.
                Return MyBase.CreateSNVTDescTable(VarType.Index, eDirection.In)
            End Get
        End Property

        ''' <summary>
        ''' Get/Set RcvHrtBeat property
        ''' </summary>
        Public Property RcvHrtBeat() As Boolean
            Get
                Return mbRcvHrtBeat
            End Get
            Set(ByVal Value As Boolean)
                ' Setting the flag has no other effect here.
                mbRcvHrtBeat = Value
            End Set
        End Property

        ''' <summary>
        ''' Get direction
        ''' </summary>
        Public Overrides ReadOnly Property Direction() As eDirection
            Get
                ' Fixed to In whatever the base class reports, which makes this NV a source of
                ' links.
                Return eDirection.In
            End Get
        End Property

#End Region

#Region " ISource "

        ''' <summary>
        ''' Gets the targets for the NVI
        ''' </summary>
        Public ReadOnly Property Targets() As Targets Implements ISource.Targets
            Get
                ' Created on first access, so an NVI without links carries no collection.
                If moTargets Is Nothing Then
                    moTargets = New Targets
                End If
                Return moTargets
            End Get
        End Property

#End Region

    End Class

End Namespace
