' Represents a named, typed parameter item that always reports itself as a permanent output in the
' parameter category, holding a Value that is created elsewhere from text. A struct type expands
' at construction into one child Parameter per struct field, and callers can later replace those
' fields or attach a separate list of nested element parameters. The typed getters all go through
' the value's Single form rendered as text, and the export index feeds the display reference
' string.
Imports JALBERIO.Common.Items
Imports JALBERIO.Common.Types
Imports JALBERIO.Common.Services
Imports System.Collections.Generic

Namespace JALBERIO.FX

<Serializable()> _
Public Class Parameter
    Inherits BaseItem
    Implements IParameter

    Private mshIndex As Short
    Private mbDisplayChangeable As Boolean

    Private m_NestedParams As IList(Of IParameter)
    Private m_reference As String = ""

    ''' <summary>
    ''' mbDisplayChangeable is assigned before pCreateFields runs so that each generated field
    ''' Parameter receives the same flag; nested parameters always start as Nothing.
    ''' </summary>
    Public Sub New(ByVal name As String, ByVal varType As Type, ByVal dispChangeable As Boolean)
        MyBase.New(name, varType)
        mbDisplayChangeable = dispChangeable
        If TypeOf (varType) Is StructType Then
            pCreateFields(varType)
        End If
        m_NestedParams = Nothing
    End Sub

    ''' <summary>
    ''' Every entry must be a Parameter instance, because the loop casts each element to Parameter;
    ''' the pre-sized FieldItems is then handed to the base SetFields.
    ''' </summary>
    Public Sub SetFields(fields As IList(Of IParameter))
        Dim flds As New FieldItems(fields.Count)
        For Each f As Parameter In fields
            flds.Add(CType(f, IFieldItem))
        Next
        MyBase.SetFields(flds)
    End Sub

    Public Sub SetNestedParams(params As IList(Of IParameter))
        m_NestedParams = params
    End Sub

    ''' <summary>
    ''' Built from ExportIndex, which is 0 until set, through ExportManager.BuildDisplayReference,
    ''' and the resulting bytes are rendered as hex.
    ''' </summary>
    Public ReadOnly Property DisplayReference(ByVal dispRefType As ExportManager.eDisplayRefType) As String
        Get
            Return ExportManager.ByteToHex(ExportManager.BuildDisplayReference(mshIndex, dispRefType))
        End Get
    End Property

    Public Property Reference() As String Implements IParameter.Reference
        Get
            Return m_reference
        End Get
        Set(ByVal value As String)
            m_reference = value
        End Set
    End Property

    Public ReadOnly Property NestedParameters() As IList(Of IParameter) Implements IParameter.NestedParameters
        Get
            Return m_NestedParams
        End Get
    End Property

    Public ReadOnly Property ParameterType() As ePropertyType Implements IParameter.ParameterType
        Get
            ' Defaults to Float. A type whose NumericID is 4004 is reported as Integer before any
            ' special-type check. An enumeration type is reported as Enumeration, and a numeric
            ' type is reported as Integer only when its B_Coef is 0, so a numeric type with a
            ' non-zero B_Coef stays Float.
            Dim propType As ePropertyType = ePropertyType.Float
            If DirectCast(Me.Type, AbstractType).NumericID = 4004 Then
                propType = ePropertyType.Integer
            Else
                Select Case SNVTTypeBuilder.GetSpecialType(CType(Me.Type, IType))
                    Case eSpecialType.Enumeration
                        propType = ePropertyType.Enumeration
                    Case eSpecialType.Numeric
                        If DirectCast(Me.Type, NumericType).B_Coef = 0 Then
                            propType = ePropertyType.Integer
                        Else
                            propType = ePropertyType.Float
                        End If
                    Case Else
                        propType = ePropertyType.Float
                End Select
            End If
            Return propType
        End Get
    End Property

    Public Property ExportIndex() As Short Implements IParameter.ExportIndex
        Get
            Return mshIndex
        End Get
        Set(ByVal index As Short)
            mshIndex = index
        End Set
    End Property

    Public ReadOnly Property DisplayChangeable() As Boolean Implements IParameter.DisplayChangeable
        Get
            Return mbDisplayChangeable
        End Get
    End Property

    Public ReadOnly Property Doublevalue() As Double
        Get
            ' Each typed getter renders Value.ToSingle as text in the current culture and parses
            ' it back as the target type. A value of 2.5 gives "2.5", which Double.Parse accepts
            ' but Integer, Long, Short and Byte parsing reject with a FormatException; Double
            ' results carry only Single precision.
            Dim val As String = Value.ToSingle.ToString
            Return Double.Parse(val)
        End Get
    End Property

    Public ReadOnly Property IntValue() As Integer
        Get
            Dim val As String = Value.ToSingle.ToString
            Return Integer.Parse(val)
        End Get
    End Property

    Public ReadOnly Property LongValue() As Long
        Get
            Dim val As String = Value.ToSingle.ToString
            Return Long.Parse(val)
        End Get
    End Property

    Public ReadOnly Property ShortValue() As Short
        Get
            Dim val As String = Value.ToSingle.ToString
            Return Short.Parse(val)
        End Get
    End Property

    Public ReadOnly Property ByteValue() As Byte
        Get
            Dim val As String = Value.ToSingle.ToString
            Return Byte.Parse(val)
        End Get
    End Property

    Public ReadOnly Property SingleValue() As Single
        Get
            Dim val As String = Value.ToSingle.ToString
            Return Single.Parse(val)
        End Get
    End Property

    Public ReadOnly Property StringValue() As String
        Get
            Return Value.ToString
        End Get
    End Property

    ''' <summary>
    ''' Parses the value's text as T, as the typed getters above do.
    ''' </summary>
    Public Function GetValue(Of T)() As T Implements IParameter.GetValue
        ' Strings skip the numeric path and return Value.ToString directly. Any other T is
        ' converted from the same Single text by Convert.ChangeType; for example, T = Integer with
        ' the text "3" gives 3.
        If GetType(T) Is GetType(String) Then Return CType(CObj(StringValue), T)
        Return CType(Convert.ChangeType(Value.ToSingle.ToString, GetType(T)), T)
    End Function

    ''' <summary>
    ''' Fixed for every Parameter, whatever its type or origin.
    ''' </summary>
    Public Overrides ReadOnly Property Direction As JALBERIO.Common.Items.eDirection
        Get
            Return JALBERIO.Common.Items.eDirection.Output
        End Get
    End Property

    Public Overrides ReadOnly Property ItemCategory As eItemCategory
        Get
            Return eItemCategory.Parameter
        End Get
    End Property

    Public Overrides ReadOnly Property IsPermanent As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Each struct field becomes a child Parameter built from the field's FieldName and type,
    ''' marked as fixed-type, parented to this item and numbered from 0 in struct order. A child
    ''' whose own type is a struct expands recursively through the same constructor. The Add calls
    ''' need Fields to be non-null.
    ''' </summary>
    Private Sub pCreateFields(varType As Type)
        Dim stType As StructType = DirectCast(varType, StructType)
        If Not Fields Is Nothing Then CType(Fields, FieldItems).Clear()
        Dim i As Integer
        For Each fld As Type In stType.Fields
            Dim fldItem As Item = New Parameter(DirectCast(fld, AbstractType).FieldName, fld, Me.mbDisplayChangeable)
            fldItem.HasFixedType = True
            fldItem.Parent = CType(Me, IStructItem)
            fldItem.Index = i
            i += 1
            CType(Fields, FieldItems).Add(CType(fldItem, IFieldItem))
        Next
    End Sub

#Region "IParameter Implementation"

    Private m_GlobalKey As String = ""

    Public Property GlobalKey As String Implements IParameter.GlobalKey
        Get
            Return m_GlobalKey
        End Get
        Set(ByVal value As String)
            m_GlobalKey = value
        End Set
    End Property

    ''' <summary>
    ''' Writes the same field as the GlobalKey setter; ParameterBuilder uses it to stamp derived
    ''' keys during loading and updating.
    ''' </summary>
    Friend Sub SetGlobalkey(ByVal key As String)
        m_GlobalKey = key
    End Sub

#End Region

End Class

End Namespace
