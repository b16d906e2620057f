Imports System.Collections
Imports JALBERIO.Common.Utilities

Namespace JALBERIO.FX.Profiles
    ''' <summary>
    '''     Abstract class for Profiles
    ''' </summary>
    <Serializable()> _
    Public MustInherit Class Profile
        Inherits CloneableAdapter

#Region " Private variables "

        ''' <summary>
        '''     Profile name
        ''' </summary>
        Private msName As String

        ''' <summary>
        '''     Profile description
        ''' </summary>
        Private msDescription As String

#End Region

#Region " Protected variables "

        ''' <summary>
        ''' Neither base constructor assigns these. NVs and CPs return Nothing unless a derived
        ''' class fills them, and for binary serialization their contents must be serializable too.
        ''' </summary>
        Protected moNVs As CollectionBase
        Protected moCPs As CollectionBase

#End Region

#Region " Constructors "

        Sub New()
        End Sub

        ''' <summary>
        '''     Constructor
        ''' </summary>
        ''' <param name="Name"></param>
        ''' <param name="Description"></param>
        Sub New(ByVal Name As String, ByVal Description As String)
            ' Name and Description have no setters, so they are fixed at construction. The
            ' parameterless constructor leaves both Nothing.
            msName = Name
            msDescription = Description
        End Sub

#End Region

#Region " Public functionality "

        ''' <summary>
        '''     Gets the profile Name
        ''' </summary>
        ''' <value>
        '''     The Name of the profile.
        ''' </value>
        ''' <returns>Profile Name</returns>
        ReadOnly Property Name() As String
            Get
                Return msName
            End Get
        End Property

        ''' <summary>
        '''     Gets the profile Descriptioin
        ''' </summary>
        ''' <value>
        '''     The Description of the profile.
        ''' </value>
        ReadOnly Property Description() As String
            Get
                Return msDescription
            End Get
        End Property

        ''' <summary>
        '''     Gets the list of Network Variables
        ''' </summary>
        ''' <value>
        '''     The list of Network Variables.
        ''' </value>
        '''<returns>Network Variables list</returns>
        Public Overridable ReadOnly Property NVs() As CollectionBase
            Get
                ' Returns the stored collection itself, not a copy, so callers that change it
                ' change the profile.
                Return moNVs
            End Get
        End Property

        ''' <summary>
        '''     Gets the list of Configuration Properties
        ''' </summary>
        ''' <value>
        '''     The list of Configuration Properties.
        ''' </value>
        ''' <returns>Configuration Properties list</returns>
        Public Overridable ReadOnly Property CPs() As CollectionBase
            Get
                Return moCPs
            End Get
        End Property

#End Region

    End Class
End Namespace
