Imports JALBERIO.FX.Types
Imports JALBERIO.Common.Interfaces
Imports JALBERIO.Common.Items
Imports JALBERIO.Common.Types

Namespace JALBERIO.FX.Profiles
''' <summary>
''' Basic class for all device profile data which are visible to FX. 
''' </summary>
Public Class FXDeviceItem
    Inherits FXBaseItem
    Implements IFXSource
    Implements IFXTarget

    ''' <summary>
    ''' Tag position, changed only through SetPositionIndex from inside this assembly.
    ''' </summary>
    Private mshPositionIndex As Int16
    ''' <summary>
    ''' -1 marks the item as not exported. A new item holds 0, so it counts as exported until set to
    ''' -1.
    ''' </summary>
    Private mshExportIndex As Int16
    Private mbMandatory As Boolean
    ''' <summary>
    ''' Protected so FXDeviceNV can set it directly in SetNvoCompList.
    ''' </summary>
    Protected moVarTypeIDs As VariableTypeIDs

#Region " Construction / Destruction "

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal name As String)
        Me.New(name, name)
    End Sub

    Public Sub New(ByVal name As String, ByVal userName As String)
        Me.New(name, userName, Nothing, False)
    End Sub

    Public Sub New(ByVal name As String, ByVal oType As Type, ByVal mandatory As Boolean)
        Me.New(name, name, oType, mandatory)
    End Sub

    ''' <summary>
    ''' An item built from a field is always mandatory and takes that field's parent and index.
    ''' </summary>
    Public Sub New(ByVal strItem As IFieldItem)
        Me.New(strItem.Name, CType(strItem.Type, Type), True)
        setParent(strItem.Parent)
        setIndex(strItem.Index)
    End Sub

    Public Sub New(ByVal name As String, ByVal userName As String, ByVal oType As Type, ByVal mandatory As Boolean)
        MyBase.New(name, userName, CType(oType, IType))
        mbMandatory = mandatory
    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' Get position of the information Field. 
    ''' This position also is identify Tag.
    ''' </summary>
    Public ReadOnly Property PositionIndex() As Int16
        Get
            Return mshPositionIndex
        End Get
    End Property


    ''' <summary>
    ''' Index of the Export element.
    ''' If parameter marked as Not Exported property contains -1.
    ''' </summary>
    Public Property ExportIndex() As Int16
        Get
            Return mshExportIndex
        End Get
        Set(ByVal value As Int16)
            mshExportIndex = value
        End Set
    End Property


    ''' <summary>
    ''' Export Discreet property
    ''' </summary>
    Public ReadOnly Property Exported() As Boolean
        Get
            ' Only -1 means not exported; 0 and any other negative value count as exported.
            If mshExportIndex = -1 Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property


    ''' <summary>
    ''' Mandatory flag of the element.
    ''' </summary>
    Public ReadOnly Property Mandatory() As Boolean
        Get
            Return mbMandatory
        End Get
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Recompute after Targets changes; CompatibleList returns this cached result, not a live one.
    ''' </summary>
    Public Sub CalculateCompList()
        moVarTypeIDs = pCalculateCompList()
    End Sub

#End Region

#Region "IFXSource/IFXTarget implementation"


    ''' <summary>
    ''' Set the Position Index property of the information element
    ''' </summary>
    ''' <param name="posIndex">New index of the block, use for the tag calculation.</param>
    ''' <remarks>Index automatically prefixed with B and used in template.</remarks>
    Friend Sub SetPositionIndex(ByVal posIndex As Int16)
        mshPositionIndex = posIndex
    End Sub


    ''' <summary>
    ''' Add a Source to the field
    ''' </summary>
    ''' <param name="Src">IFXSource Source object</param>
    Public Function AddSource(ByVal Src As IFXSource) As BaseLink Implements IFXSource.AddSource, ILink.AddSource
        ' One source per item; a later call replaces the earlier one.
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
    Public ReadOnly Property CompatibleList() As VariableTypeIDs Implements IFXSource.CompatibleList, IFXTarget.CompatibleList
        Get
            Return moVarTypeIDs
        End Get
    End Property

    Public ReadOnly Property Link() As BaseLink Implements ILink.Link
        Get
        End Get
    End Property

    Public ReadOnly Property Source() As IFXSource Implements IFXSource.Source, IFXTarget.Source
        Get
            Return moSource
        End Get
    End Property

    Public ReadOnly Property Targets() As FXTargets Implements IFXSource.Targets
        Get
            ' Created on first access, so items that are never linked carry no collection.
            If moTargets Is Nothing Then
                moTargets = New FXTargets
            End If
            Return moTargets
        End Get
    End Property

#End Region

#Region " Helper Functions "


    ''' <summary>
    ''' Intersection of the targets' lists: only types present in every target. Targets {A,B,C} and
    ''' {B,C,D} give {B,C}. With no targets the result is Nothing, not an empty list.
    ''' </summary>
    Private Function pCalculateCompList() As VariableTypeIDs
        Dim oList As VariableTypeIDs
        Dim oMainList As VariableTypeIDs
        If Not (moTargets Is Nothing) AndAlso (moTargets.Count > 0) Then
            oList = New VariableTypeIDs
            Dim bCompatable As Boolean
            oMainList = moTargets(0).CompatibleList
            Dim oT As IFXTarget
            For Each oT In moTargets
                ' Starts from the shortest list, since the intersection cannot be larger than it;
                ' this keeps the candidate set small.
                If oT.CompatibleList.Count < oMainList.Count Then
                    oMainList = oT.CompatibleList
                End If
            Next
            Dim sType As String
            Dim oD As IFXTarget
            For Each sType In oMainList
                'check all exist in the targets
                bCompatable = True
                For Each oD In moTargets
                    If Not oD.CompatibleList.Exist(sType) Then
                        bCompatable = False
                        ' A single target lacking the type is enough to reject it.
                        Exit For
                    End If
                Next
                If bCompatable Then
                    'it is compatible for all targets
                    oList.Add(sType)
                End If
            Next
        End If
        Return oList
    End Function

#End Region

End Class
End Namespace
