' Attribute of behavior kind. When built from a struct type, it replaces its field list with one
' child BehaviorAttribute per struct field. Each child is built by the same constructor, so nested
' structs become a tree of attributes. Its Name marks it as the special "Types" or "Units"
' attribute. For enum-typed attributes it exposes the type's states and maps the current value
' back to the matching state.
Option Explicit On
Option Strict On
Option Infer On
Imports JALBERIO.Common.Types

Namespace JALBERIO.FX.Objects
    ''' <summary>
    ''' BehaviorA class
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()> _
    Public Class BehaviorAttribute
        Inherits Attribute

        Public Overrides ReadOnly Property AttributeType() As JALBERIO.Common.Objects.eAttributeType
            Get
                Return JALBERIO.Common.Objects.eAttributeType.Behavior
            End Get
        End Property

#Region "Enumerations"
#End Region ' Enumerations

#Region "Constants"

        ''' <summary>
        ''' Names that IsType and IsUnit compare with the whole attribute name, so "Units" matches
        ''' but "UnitsMax" does not.
        ''' </summary>
        Private Const ATT_TYPE_NAME As String = "Types"
        Private Const ATT_UNIT_NAME As String = "Units"

#End Region ' Constants

#Region "Data Members"
#End Region ' Data Members

#Region "Constructors"

        Public Sub New(ByVal name As String, ByVal visible As Boolean)
            MyBase.New(name, visible)
        End Sub

#End Region ' Constructors

#Region "Functions"

        Public Sub New(ByVal name As String, ByVal type As JALBERIO.Common.Types.Type, ByVal visible As Boolean, ByVal fwInfo As FWInfo)
            MyBase.New(name, type, visible, fwInfo)
            'Shadows name and type for fields
            If TypeOf (type) Is StructType Then
                Dim oStructType As StructType = CType(type, StructType)
                ' The fields the base constructor set up are discarded and rebuilt as
                ' BehaviorAttribute children. Each child runs this same constructor, so a struct
                ' inside a struct gets its own children.
                MyBase.Fields.Clear()
                Dim index As Integer
                For Each field As Type In oStructType.Fields
                    Dim defaultVal As IValue = Nothing
                    If field.HasDefault = True Then
                        defaultVal = field.Default
                    End If
                    Dim item As JALBERIO.Common.Items.Item = New BehaviorAttribute(field.FieldName, field, visible, fwInfo)

                    item.Parent = Me
                    ' Children are numbered from 0 in the order the struct type lists its fields,
                    ' and each has this attribute as Parent.
                    item.Index = index
                    index += 1
                    MyBase.Fields.Add(CType(item, JALBERIO.Common.Items.IFieldItem))
                Next
            End If
        End Sub

        ''' <summary>
        ''' States readonly property (in case of state attribute there are states)
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property States() As JALBERIO.Common.Types.States
            Get
                ' Valid only for enum-typed attributes; any other type makes the cast to EnumType
                ' fail.
                Return CType(CType(MyBase.Type, JALBERIO.Common.Types.EnumType).States, JALBERIO.Common.Types.States)
            End Get
        End Property

        ''' <summary>
        ''' determines if attribute represents unit
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property IsUnit() As Boolean
            Get
                If Name = ATT_UNIT_NAME Then
                    Return True
                End If
                Return False
            End Get
        End Property

        ''' <summary>
        ''' determines if attribute represents type
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property IsType() As Boolean
            Get
                If Name = ATT_TYPE_NAME Then
                    Return True
                End If
                Return False
            End Get
        End Property

        ''' <summary>
        ''' CurrentState method
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function CurrentState() As JALBERIO.Common.Types.AttributeState
            ' The current value must be an EnumValue. Its state value is narrowed to Short and
            ' compared with each state in turn. A value of 2 returns the state whose Value is 2,
            ' and a value that matches no state returns Nothing.
            Dim index As Short = CShort(CType(MyBase.Value, EnumValue).ToState.Value)
            For Each state As AttributeState In CType(MyBase.Type, EnumType).States
                If state.Value = index Then
                    Return state
                End If
            Next
            Return Nothing
        End Function

#End Region ' Functions

    End Class
End Namespace
