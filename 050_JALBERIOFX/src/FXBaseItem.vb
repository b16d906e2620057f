' Provides an abstract item that keeps one optional source and a list of targets, and reports from
' them whether it is wired into a scheme. The Direction property, which subclasses override,
' decides which side counts as internal and which as external. For an input, the targets are
' internal and the source is external. For an output, the two are swapped. Connected recurses
' through nested FXBaseItem fields of a struct-typed item before it looks at the item's own links.
Imports JALBERIO.Common.Items
Imports CommonTypes = JALBERIO.Common.Types

Namespace JALBERIO.FX

    Public MustInherit Class FXBaseItem : Inherits StructItem : Implements IConnectionItem

#Region " Private Members "

        Private msUserName As String
        Private msKey As String
        Protected moTargets As FXTargets
        Protected moSource As IFXSource

#End Region

#Region " Public Methods and Properties "

        ''' <summary>
        ''' Casting Nothing to String makes overload resolution pick the single-name constructor, so
        ''' both the name and the user name end up Nothing.
        ''' </summary>
        Public Sub New()
            Me.New(CType(Nothing, String))
        End Sub

        ''' <summary>
        ''' The user name defaults to the item name until UserName is assigned.
        ''' </summary>
        Public Sub New(ByVal name As String)
            Me.New(name, name)
        End Sub

        Public Sub New(ByVal name As String, ByVal varType As CommonTypes.Type)
            Me.New(name, name, varType)
        End Sub

        Public Sub New(ByVal name As String, ByVal userName As String)
            Me.New(name, userName, Nothing)
        End Sub

        Public Sub New(ByVal name As String, ByVal userName As String, ByVal varType As CommonTypes.IType)
            ' No constructor sets Key, so it stays Nothing until a caller assigns it.
            MyBase.New(varType, name, 0, Nothing, False)
            msUserName = userName
        End Sub

        Public ReadOnly Property InternalConnected() As Boolean Implements IConnectionItem.InternalConnected
            Get
                If Direction = eDirection.Input Then
                    If Not moTargets Is Nothing Then
                        Return moTargets.Count > 0
                    Else
                        Return False
                    End If
                ElseIf Direction = eDirection.Output Then
                    Return Not moSource Is Nothing
                Else
                    ' Nothing converted to Boolean is False, so an item whose Direction is neither
                    ' Input nor Output reports False.
                    Return Nothing
                End If
            End Get
        End Property

        Public ReadOnly Property ExternalConnected() As Boolean Implements IConnectionItem.ExternalConnected
            Get
                If Direction = eDirection.Input Then
                    Return Not moSource Is Nothing
                ElseIf Direction = eDirection.Output Then
                    If Not moTargets Is Nothing Then
                        Return moTargets.Count > 0
                    Else
                        Return False
                    End If
                Else
                    ' Same conversion as in InternalConnected: an undefined direction yields
                    ' False.
                    Return Nothing
                End If
            End Get
        End Property

        Public Property UserName() As String
            Get
                Return msUserName
            End Get
            Set(ByVal value As String)
                msUserName = value
            End Set
        End Property

        Public ReadOnly Property Connected() As Boolean
            Get
                ' For a struct, any connected nested FXBaseItem field makes the whole item
                ' connected. Fields of other types are skipped.
                If Not Type Is Nothing AndAlso TypeOf Type Is CommonTypes.StructType Then
                    Dim oField As FXBaseItem
                    For Each field As IFieldItem In Fields
                        If TypeOf field Is FXBaseItem Then
                            oField = DirectCast(field, FXBaseItem)
                            If oField.Connected Then
                                Return True
                            End If
                        End If
                    Next
                    ' No nested field is connected, so the result falls back to the struct's own
                    ' source and targets.
                    Return pIsConnected(moTargets, moSource)
                Else
                    Return pIsConnected(moTargets, moSource)
                End If
            End Get
        End Property

        Public Property Key() As String
            Get
                Return msKey
            End Get
            Set(ByVal value As String)
                msKey = value
            End Set
        End Property

        ''' <summary>
        ''' The base returns Undefined, so both connection properties return False unless a subclass
        ''' overrides this.
        ''' </summary>
        Public Overridable ReadOnly Property Direction() As eDirection
            Get
                Return eDirection.Undefined
            End Get
        End Property

        Public Function GetItemByName(ByVal name As String) As FXBaseItem
            Dim res As FXBaseItem = Nothing
            If Not Fields Is Nothing AndAlso Fields.Count > 0 Then
                ' Each field is converted to FXBaseItem as the loop runs, so every entry in Fields
                ' must be one. The first name match wins, and Nothing is returned when nothing
                ' matches or Fields is empty or Nothing.
                For Each field As FXBaseItem In Fields
                    If (field.Name = name) Then
                        res = field
                        Exit For
                    End If
                Next
            End If
            Return res
        End Function

#End Region

#Region " Private Method "

        'Used to know if a FXBaseItem is connected or not (Internally or exernally connected inside an structure or of the scheme).
        Private Function pIsConnected(ByVal targets As FXTargets, ByVal source As IFXSource) As Boolean
            If Not targets Is Nothing Then
                ' True when at least one target exists or a source is set. The direction does not
                ' matter here.
                Return CType(targets.Count > 0, Boolean) Or CType(Not source Is Nothing, Boolean)
            Else
                Return CType(Not source Is Nothing, Boolean)
            End If
        End Function

#End Region

    End Class

End Namespace
