' Network-profile variable that acts both as a link source and as a target. Its direction is fixed
' at construction and defaults to Both when none is given. A struct type expands into a tree of
' child NVs, one per struct field, each visible, not mandatory and sharing the parent's direction.
' As a source, it creates its targets collection lazily; as a target, it records the source handed
' to AddSource.
Imports JALBERIO.Common.Interfaces
Imports JALBERIO.Common.Items
Imports JALBERIO.Common.Types

Namespace JALBERIO.FX.Profiles

    ''' <summary>
    ''' The class defines the Application Profile Object Network Variable Input/Output for FX
    ''' </summary>
    Public Class FXNetworkNV
        Inherits FXNetworkItem
        Implements IFXTarget
        Implements IFXSource

        Private mDirection As eDirection

#Region " Construction / Destruction "

        ''' <summary>
        ''' The parameterless and name-only forms pass no type, so no children are built, and they
        ''' use direction Both.
        ''' </summary>
        Public Sub New()
            Me.New("Unknown", Nothing, eDirection.Both)
        End Sub

        Public Sub New(ByVal Name As String)
            Me.New(Name, Nothing, eDirection.Both)
        End Sub

        Public Sub New(ByVal name As String, ByVal type As Type, ByVal direction As eDirection)
            Me.New(name, type, True, False, direction)
        End Sub

        Public Sub New(ByVal name As String, ByVal type As Type, ByVal visible As Boolean, ByVal mandatory As Boolean, ByVal direction As eDirection)
            Me.New(name, type, visible, mandatory, "", direction)
        End Sub

        Public Sub New(ByVal name As String, ByVal type As Type, ByVal visible As Boolean, ByVal mandatory As Boolean, ByVal selfDoc As String, ByVal direction As eDirection)
            MyBase.New(name, type, visible, mandatory, selfDoc)
            ' Children go through the five-argument constructor, so nested structs recurse and
            ' every descendant gets an empty self-doc.
            If TypeOf type Is StructType Then
                Dim s As StructType = CType(type, StructType)
                If Not (Me.Fields Is Nothing) Then
                    Me.Fields.Clear()
                End If
                ' i counts from 0, so each child's index is its position in the struct's field
                ' list.
                Dim i As Integer
                For Each t As Type In s.Fields
                    Dim f As New FXNetworkNV(t.Name, t, True, False, direction)
                    f.setParent(Me)
                    f.setIndex(i)
                    i += 1
                    Me.Fields.Add(f)
                Next
            End If
            ' Direction is assigned after the children are built; they receive it through the
            ' constructor argument, not from this field.
            mDirection = direction
        End Sub

#End Region

#Region " Properties "


        ''' <summary>
        ''' This parameter has direction in relation to the application.
        ''' </summary>
        Public Overrides ReadOnly Property Direction() As eDirection
            Get
                Return mDirection
            End Get
        End Property

#End Region

#Region " Methods "

#End Region

#Region " Helper Functions "
#End Region

#Region "IFXSource/IFXTarget implementation"


        ''' <summary>
        ''' Add a Source to the field
        ''' </summary>
        ''' <param name="Src">IFXSource Source object</param>
        Public Function AddSource(ByVal Src As IFXSource) As BaseLink Implements IFXSource.AddSource, ILink.AddSource
            ' Only the source reference is kept, and the Source property returns that same field.
            moSource = Src
        End Function

        ''' <summary>
        ''' Clear all links, if any.
        ''' </summary>
        Public Sub Clear() Implements ILink.Clear
        End Sub

        ''' <summary>
        ''' Calculated list of compatible variable types.
        ''' </summary>
        Public ReadOnly Property CompatibleList() As Types.VariableTypeIDs Implements IFXSource.CompatibleList, IFXTarget.CompatibleList
            Get
            End Get
        End Property

        Public ReadOnly Property Link() As BaseLink Implements ILink.Link
            Get
            End Get
        End Property

        ''' <summary>
        ''' Get the Source object.
        ''' </summary>
        Public ReadOnly Property Source() As IFXSource Implements IFXSource.Source, IFXTarget.Source
            Get
                Return moSource
            End Get
        End Property

        ''' <summary>
        ''' Targets
        ''' </summary>
        Public ReadOnly Property Targets() As FXTargets Implements IFXSource.Targets
            Get
                ' The collection is created on first access, so a new NV returns a collection
                ' rather than Nothing.
                If moTargets Is Nothing Then
                    moTargets = New FXTargets
                End If
                Return moTargets
            End Get
        End Property

#End Region

    End Class

End Namespace
