' Wraps application items as variables that a skin can show and edit, each with a string ID and a
' measure system applied when numeric values are read or written. ItemSkinVariable forwards the
' IItem members to the wrapped item, converting numbers to its own system, and keeps the value
' text from creation so that IsChanged can detect edits. StructItemSkinVariable adds access to
' structure fields, and TempSkinVariable holds only an ID and the raw text read from a saved file.
' SkinVariables is an untyped list searched by position or by ID.
Imports JALBERIO.Common.UoM
Imports JALBERIO.Common.Items
Imports JALBERIO.Common.Types
Imports JALBERIO.Skin.RefUri

Public MustInherit Class SkinVariable
    Private _sID As String
    ''' <summary>
    ''' Defaults to SI; ItemSkinVariable overwrites it in its constructor, while TempSkinVariable
    ''' keeps the default.
    ''' </summary>
    Protected _eUoMSet As MeasureSystem = MeasureSystem.SI

    Public Sub New(ByVal id As String)
        _sID = id
    End Sub

    Public ReadOnly Property ID() As String
        Get
            Return _sID
        End Get
    End Property

    Public Property UnitOfMeasure() As MeasureSystem
        Get
            Return _eUoMSet
        End Get
        Set(ByVal value As MeasureSystem)
            _eUoMSet = value
        End Set
    End Property

End Class

Public Class ItemSkinVariable
    Inherits SkinVariable
    Implements IItem

    Protected _item As IApplicationItem
    Private _val As String
    Private _RefUri As APDRefUri

    Public Sub New(ByVal id As String, ByVal item As IApplicationItem, ByVal UoM As MeasureSystem, ByVal uri As APDRefUri)
        MyBase.New(id)

        _item = item
        ' Snapshot of the value text, taken only here and never refreshed, which is the baseline
        ' for IsChanged.
        _val = item.Value.ToString
        _eUoMSet = UoM
        _RefUri = uri
    End Sub

    ''' <summary>
    ''' True while the item's current value text differs from the snapshot; setting the value back
    ''' to the original text makes it False again.
    ''' </summary>
    Public ReadOnly Property IsChanged() As Boolean
        Get
            'Check if value different from the original
            If _item.Value.ToString() = _val Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property

#Region "IItem implementation"
    Public ReadOnly Property EditableName() As Boolean Implements IItem.EditableName
        Get
            Return _item.EditableName
        End Get
    End Property

    Public ReadOnly Property FixedType() As Boolean Implements IItem.FixedType
        Get
            Return _item.FixedType
        End Get
    End Property

    Public Property Name() As String Implements IItem.Name
        Get
            Return _item.Name
        End Get
        Set(ByVal Value As String)
            _item.Name = Value
        End Set
    End Property

    ''' <summary>
    ''' Key is not stored: reads return Nothing and writes are ignored.
    ''' </summary>
    Public Property [Key]() As String Implements IItem.Key
        Get
            Return Nothing
        End Get
        Set(ByVal value As String)
            'Nothing to do here
        End Set
    End Property

    Public Property Type() As IType Implements IItem.Type
        Get
            Return _item.Type
        End Get
        Set(ByVal Value As IType)
            _item.Type = Value
        End Set
    End Property

    ''' <summary>Does an action to retrieve the Value with MeasureSystem set to International</summary>
    Public ReadOnly Property OriginalValue() As IValue
        Get
            ' SaveExpressFile uses this property so that numeric values are written in SI,
            ' whatever system the variable shows.
            If TypeOf _item.Value Is INumericValue Then
                CType(_item.Value, INumericValue).System = MeasureSystem.SI
            End If
            Return _item.Value
        End Get
    End Property

    Public Property Value() As IValue Implements IItem.Value
        Get
            ' Numeric values are given this variable's measure system before they are returned, so
            ' the skin reads them in its chosen units.
            If TypeOf _item.Value Is INumericValue Then
                CType(_item.Value, INumericValue).System = Me._eUoMSet
            End If

            Dim iV As IValue
            iV = _item.Value

            Return iV
        End Get
        Set(ByVal oValue As IValue)

            'Fill default Unit of Measure
            If TypeOf oValue Is INumericValue Then
                CType(oValue, INumericValue).System = Me._eUoMSet
            End If
            Dim iV As IValue
            iV = oValue
            ' The incoming value already carries this variable's system when it reaches the item;
            ' ValueChanged then fires with this wrapper as sender, so listeners see the skin
            ' variable, not the inner item.
            _item.Value = iV
            RaiseEvent ValueChanged(Me, iV)
        End Set
    End Property

    Public Event ValueChanged As ValueChangedHandler Implements IItem.ValueChanged

    Public Property [ReadOnly]() As Boolean Implements IItem.ReadOnly
        Get
            Return _item.ReadOnly
        End Get
        Set(ByVal value As Boolean)
            _item.ReadOnly = value
        End Set
    End Property

    Public Sub ResetToDefault() Implements IItem.ResetToDefault
        _item.ResetToDefault()
    End Sub

    Public Sub ResetToInvalid() Implements IItem.ResetToInvalid
        _item.ResetToInvalid()
    End Sub
#End Region

#Region "IOverridableItem implementation"
    ''' <summary>
    ''' The wrapped item must also implement IOverridableItem, or both accessors throw
    ''' InvalidCastException.
    ''' </summary>
    Public Property TypeOverride() As IType Implements IOverridableItem.TypeOverride
        Get
            Return CType(_item, IOverridableItem).TypeOverride
        End Get

        Set(ByVal value As IType)
            CType(_item, IOverridableItem).TypeOverride = value
        End Set
    End Property

#End Region

End Class

Public Class StructItemSkinVariable : Inherits ItemSkinVariable
    Implements IStructItem

    Public Sub New(ByVal id As String, ByVal item As IApplicationItem, ByVal UoM As MeasureSystem, ByVal uri As APDRefUri)
        MyBase.New(id, item, UoM, uri)
    End Sub

#Region "IStructItem implementation"
    ''' <summary>
    ''' Both members cast the wrapped item to IStructItem, so this class must only wrap structured
    ''' items.
    ''' </summary>
    Public ReadOnly Property Fields() As IFieldItems Implements IStructItem.Fields
        Get
            Return CType(_item, IStructItem).Fields
        End Get
    End Property

    Public Function RetrieveRoot() As IItem Implements IStructItem.RetrieveRoot
        Return CType(_item, IStructItem).RetrieveRoot()
    End Function
#End Region
End Class

Public Class TempSkinVariable : Inherits SkinVariable

    ''' <summary>
    ''' Raw value text from the Express file, kept unconverted; the measure system stays at its SI
    ''' default.
    ''' </summary>
    Private _sValue As String

    Public Sub New(ByVal id As String, ByVal value As String)
        MyBase.New(id)

        _sValue = value
    End Sub

    Public ReadOnly Property Value() As String
        Get
            Return _sValue
        End Get
    End Property

End Class

Public Class SkinVariables : Inherits CollectionBase

    ''' <summary>
    ''' Accepts any SkinVariable and does not reject an ID or an object that is already present.
    ''' </summary>
    Public Sub Add(ByVal skinVar As SkinVariable)
        Me.InnerList.Add(skinVar)
    End Sub

    Default Public ReadOnly Property Item(ByVal index As Integer) As ExpressServer.SkinVariable
        Get
            Return CType(InnerList(index), SkinVariable)
        End Get
    End Property

    ''' <summary>
    ''' Linear search that returns the first entry whose ID equals iD, or Nothing when none matches.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal iD As String) As ExpressServer.SkinVariable
        Get
            Dim oSkinVar As SkinVariable
            For i As Integer = 0 To InnerList.Count - 1
                oSkinVar = CType(Me.InnerList(i), SkinVariable)
                If oSkinVar.ID = iD Then
                    Return oSkinVar
                End If
            Next i

            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Tests object identity, not ID, so a different object with the same ID gives False.
    ''' </summary>
    Public Function Exist(ByVal skinVar As SkinVariable) As Boolean
        Dim bExist As Boolean = False
        Dim var As SkinVariable
        Dim o As Object

        For Each o In Me.InnerList
            var = CType(o, SkinVariable)
            If var Is skinVar Then
                bExist = True
            End If
        Next

        Return bExist
    End Function

End Class
