' Base for FX instance items that can be wired to a source and to targets, built on StructItem and
' exposed through the application and connection interfaces. Connection state is derived from the
' protected moTargets and moSource. The Input or Output direction that derived classes report
' decides which side counts as internal and which as external. Connected walks struct fields
' recursively before it looks at the item's own links. Every constructor chains to one that passes
' the type and name to StructItem and clears HasFixedType.
Imports JALBERIO.Common.Interfaces
Imports JALBERIO.Common.Types
Imports JALBERIO.Common.Utilities
Imports JALBERIO.Common.Items


Namespace JALBERIO.FX
	' Base item for FX instance data

    <Serializable()> _
    Public MustInherit Class BaseItem
        Inherits StructItem
        Implements IConnectionItem, JALBERIO.Common.Items.IApplicationItem

        ''' <summary>
        ''' For an input, the internal links are its targets; for an output, its source. Any other
        ''' direction leaves the getter without a Return, so it yields False.
        ''' </summary>
        ReadOnly Property InternalConnected() As Boolean Implements IConnectionItem.InternalConnected
            Get
                If Direction = eDirection.Input Then
                    If moTargets IsNot Nothing Then
                        Return (moTargets.Count > 0)
                    Else
                        Return False
                    End If
                ElseIf Direction = eDirection.Output Then
                    Return (moSource IsNot Nothing)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Mirrors InternalConnected: an input is fed externally by its source, and an output
        ''' drives its targets externally.
        ''' </summary>
        ReadOnly Property ExternalConnected() As Boolean Implements IConnectionItem.ExternalConnected
            Get
                If Direction = eDirection.Input Then
                    Return (moSource IsNot Nothing)
                ElseIf Direction = eDirection.Output Then
                    If moTargets IsNot Nothing Then
                        Return (moTargets.Count > 0)
                    Else
                        Return False
                    End If
                End If
            End Get
        End Property

        Property AvailableTypes() As ITypeInfoList Implements IApplicationItem.AvailableTypes
            Get
                Return moAvalivableTypes
            End Get
            Set(ByVal value As ITypeInfoList)
                moAvalivableTypes = value
            End Set
        End Property

        ' Define the type with the real return type 
        Public Overridable Overloads Property Type() As JALBERIO.Common.Types.Type
            Get
                ' Casts whatever the base holds; a stored type that is not a Types.Type makes
                ' CType throw InvalidCastException.
                Return CType(MyBase.Type, JALBERIO.Common.Types.Type)
            End Get
            Set(ByVal value As JALBERIO.Common.Types.Type)
                MyBase.Type = value
            End Set
        End Property

        ' Define the type with the real return type 
        Public Overloads Property Value() As JALBERIO.Common.Types.Value
            Get
                ' Same cast as Type: a base value of another kind makes CType throw, and Nothing
                ' passes through as Nothing.
                Return CType(MyBase.Value, JALBERIO.Common.Types.Value)
            End Get
            Set(ByVal value As JALBERIO.Common.Types.Value)
                MyBase.Value = value
            End Set
        End Property

        Public MustOverride ReadOnly Property Direction() As eDirection Implements IApplicationItem.Direction

        Public MustOverride ReadOnly Property ItemCategory() As eItemCategory Implements IApplicationItem.ItemCategory

        ''' <summary>
        ''' Stays -1 until the compiler gives the item its index in the export.
        ''' </summary>
        Public Property ExportIndex() As Short Implements IApplicationItem.ExportIndex
            Get
                Return mshExportIndex
            End Get
            Set(ByVal value As Short)
                mshExportIndex = value
            End Set
        End Property

        Public Property UserName() As String Implements IApplicationItem.UserName
            Get
                Return msUserName
            End Get
            Set(ByVal value As String)
                msUserName = value
            End Set
        End Property

        Public ReadOnly Property Connected() As Boolean Implements IApplicationItem.IsConnected
            Get
                ' For a struct, any connected field makes the whole item connected, checked
                ' recursively through nested BaseItem fields; fields that are not BaseItem are
                ' skipped. Only when no field is connected do the item's own targets and source
                ' decide.
                If Type IsNot Nothing AndAlso TypeOf Type Is JALBERIO.Common.Types.StructType Then
                    ' Get first connected fields

                    For Each nItem As IFieldItem In Fields
                        If TypeOf nItem Is BaseItem Then
                            'call recursive
                            If CType(nItem, BaseItem).Connected Then
                                Return True
                            End If
                        End If
                    Next
                    Return pIsConnected(moTargets, moSource)
                Else
                    Return pIsConnected(moTargets, moSource)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Linear search over Fields for the first field whose Name equals name. Returns Nothing
        ''' when Fields is Nothing, is empty, or has no match.
        ''' </summary>
        Public Function GetItemByName(ByVal name As String) As BaseItem
            Dim item As BaseItem
            item = Nothing
            If Not Fields Is Nothing AndAlso Fields.Count > 0 Then
                For Each nitem As BaseItem In Fields
                    If nitem.Name = name Then
                        item = nitem
                        Exit For
                    End If
                Next
            End If

            Return item
        End Function

        ''' <summary>
        ''' True when there is at least one target or there is a source; a Nothing target list
        ''' counts as no targets.
        ''' </summary>
        Private Function pIsConnected(ByVal targets As Targets, ByVal source As ISource) As Boolean
            If targets IsNot Nothing Then
                Return (targets.Count > 0) Or (source IsNot Nothing)
            Else
                Return (source IsNot Nothing)
            End If
        End Function

        ''' <summary>
        ''' With no name, the chain reaches the main constructor with Nothing for the name, the user
        ''' name and the type.
        ''' </summary>
        Public Sub New()
            Me.New(Nothing)
        End Sub

        Public Sub New(ByVal name As String)
            Me.New(name, name)
        End Sub

        Public Sub New(ByVal name As String, ByVal varType As JALBERIO.Common.Types.Type)
            Me.New(name, name, varType)
        End Sub

        Public Sub New(ByVal name As String, ByVal userName As String)
            Me.New(name, userName, Nothing)
        End Sub

        Public Sub New(ByVal name As String, ByVal userName As String, ByVal varType As JALBERIO.Common.Types.IType)
            ' Every other constructor ends here; the shorter overloads pass the name again as the
            ' user name.
            MyBase.New(varType, name, 0, Nothing, False)
            msUserName = userName
            HasFixedType = False
        End Sub


#Region " Fields "
        Private msUserName As String
        Private mbIsFieldItem As Boolean

        Private moAvalivableTypes As ITypeInfoList
        Private mshExportIndex As Short = -1

        ''' <summary>
        ''' Nothing means no link on that side. A Targets list counts as a link only when it has
        ''' entries.
        ''' </summary>
        Protected moTargets As Targets
        Protected moSource As ISource
#End Region

        Public Property IsFieldItem() As Boolean Implements IApplicationItem.IsFieldItem
            Get
                Return mbIsFieldItem
            End Get
            Set(ByVal value As Boolean)
                mbIsFieldItem = value
            End Set
        End Property

        Public Overridable ReadOnly Property CompleteName() As String Implements IApplicationItem.CompleteName
            Get
                Return MyBase.CompleteName
            End Get
        End Property

        Public MustOverride ReadOnly Property IsPermanent() As Boolean Implements IApplicationItem.IsPermanent
    End Class
End Namespace
