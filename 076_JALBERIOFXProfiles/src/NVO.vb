Imports JALBERIO.FX.Types

Namespace JALBERIO.FX.Profiles
    ''' <summary>
    ''' The class defines the Application Profile Object Network Variable Output (without attached FB)
    ''' </summary>
    Public Class NVO
        Inherits NetworkNV
        Implements ITarget

        ''' <summary>
        ''' Send-on-delta flag; this class only stores it.
        ''' </summary>
        Private mbSendOnDelta As Boolean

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
        ''' Get the tunneling config table for this NVO object. It needs to be implemented by f-blocks which support tunneling.
        ''' </summary>
        Public Overrides ReadOnly Property ConfigTable() As String
            Get
                ' The tunneling table is always built for the Out direction.
                Return MyBase.CreateConfigTable(False, eDirection.Out)
            End Get
        End Property

        ''' <summary>
        ''' Get the SNVT descriptor table of the NVO object.
        ''' </summary>
        Public Overrides ReadOnly Property SNVTDescTable() As String
            Get
                ' The descriptor is keyed by the variable type's index and always uses the Out
                ' direction.
                Return MyBase.CreateSNVTDescTable(VarType.Index, eDirection.Out)
            End Get
        End Property

        ''' <summary>
        ''' Get/Set SendOnDelta property
        ''' </summary>
        Public Property SendOnDelta() As Boolean
            Get
                Return mbSendOnDelta
            End Get
            Set(ByVal Value As Boolean)
                ' Setting the flag has no other effect here.
                mbSendOnDelta = Value
            End Set
        End Property

#End Region

#Region " ITarget "

        ''' <summary>
        ''' Calculated list of compatible variable types.
        ''' </summary>
        Public ReadOnly Property CompatibleList() As VariableTypeIDs Implements ITarget.CompatibleList
            Get
            End Get
        End Property

        ''' <summary>
        ''' Add this ITarget to a Source
        ''' </summary>
        ''' <param name="Src">ISource Source object</param>
        Public Function AddSource(ByVal Src As ISource) As BaseLink Implements ITarget.AddSource, ILink.AddSource
            ' One source per NVO; a later call replaces the earlier one, so an output is fed by at
            ' most one source.
            moSource = Src
        End Function

        ''' <summary>
        ''' Clear all links, if any.
        ''' </summary>
        Public Sub Clear() Implements ITarget.Clear, ILink.Clear
        End Sub

        ''' <summary>
        ''' Get Link
        ''' </summary>
        Public ReadOnly Property Link() As BaseLink Implements ITarget.Link, ILink.Link
            Get
            End Get
        End Property

        ''' <summary>
        ''' Get the Source object.
        ''' </summary>
        Public ReadOnly Property Source() As ISource Implements ITarget.Source, ILink.Source
            Get
                ' Returns whatever the last AddSource call stored, or Nothing if AddSource was
                ' never called.
                Return moSource
            End Get
        End Property

        ''' <summary>
        ''' Get direction
        ''' </summary>
        Public Overrides ReadOnly Property Direction() As eDirection
            Get
                ' Fixed to Out whatever the base class reports. This makes the NVO a target of
                ' links, the counterpart of NVI, which is always In and acts as a source.
                Return eDirection.Out
            End Get
        End Property

#End Region

    End Class

End Namespace
