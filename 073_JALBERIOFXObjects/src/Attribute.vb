' Base for attributes: items holding a typed current value and a default value, both produced by
' the item's AbstractType. A default comes from the type itself through SetDefault with no
' argument, or from text through SetDefault(String); SetValue turns text into a typed value the
' same way, and for enum types the text is parsed as an integer first. LoadFields walks the fields
' of a composite attribute and gives each one its DefaultValue text from XML. Subclasses override
' AttributeType.
Option Explicit On
Option Strict On
Option Infer On

Imports JALBERIO.Common.Types

Namespace JALBERIO.FX.Objects
    <Serializable()>
    Public MustInherit Class Attribute
        Inherits ObjectItem
        Implements IAttribute

#Region "Enumerations"
#End Region ' Enumerations

#Region "Constants"
#End Region ' Constants

#Region "Data Members"

        Private msTypeID As String
        ''' <summary>
        ''' Last default set by either SetDefault overload, and Nothing until one of them runs. Both
        ''' DefaultValue and the IAttribute.DefaultValue implementation return it.
        ''' </summary>
        Protected moDefValue As JALBERIO.Common.Types.Value

#End Region ' Data Members

#Region "Constructors"

        Public Sub New(ByVal name As String, ByVal visible As Boolean)
            MyBase.New(name, visible)
        End Sub

#End Region ' Constructors

#Region "Functions"

        Public Sub New(ByVal name As String, ByVal visible As Boolean, ByVal fwInfo As FWInfo)
            MyBase.New(name, visible, fwInfo)
        End Sub

        Public Sub New(ByVal name As String, ByVal type As JALBERIO.Common.Types.Type, ByVal visible As Boolean, ByVal fwInfo As FWInfo)
            MyBase.New(name, type, visible, fwInfo)
        End Sub

        ''' <summary>
        ''' xmlNode should hold one child element per field, named like the field, with a
        ''' DefaultValue child whose first child carries the text. A field with no matching element,
        ''' no DefaultValue or an empty DefaultValue keeps its current default and value. Every
        ''' entry in Fields must be an Attribute for the loop cast to succeed.
        ''' </summary>
        Public Overridable Sub LoadFields(ByVal xmlNode As Xml.XmlNode)
            If (MyBase.Fields IsNot Nothing) Then
                For Each field As Attribute In MyBase.Fields
                    Dim subnode As Xml.XmlNode = xmlNode.SelectSingleNode(field.Name)
                    If (subnode IsNot Nothing) Then
                        Dim node As Xml.XmlNode = subnode.SelectSingleNode("DefaultValue")
                        If (node IsNot Nothing AndAlso node.FirstChild IsNot Nothing) Then
                            Dim sDef As String = node.FirstChild.Value
                            field.SetDefault(sDef)
                        End If
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' DefaultValue property
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property DefaultValue() As Value
            Get
                Return moDefValue
            End Get
        End Property

        ''' <summary>
        ''' SetDefault method
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub SetDefault()
            ' The type's own default becomes both the stored default and the current value, so
            ' after this call Value and DefaultValue refer to the same object.
            moDefValue = CType(CType(MyBase.Type, AbstractType).GetDefault, Value)
            MyBase.Value = moDefValue
        End Sub

        ''' <summary>
        ''' Set default value with string
        ''' </summary>
        ''' <param name="val"></param>
        ''' <remarks></remarks>
        Public Sub SetDefault(ByVal val As String)
            Dim val1 As Object = val
            If (val IsNot Nothing) Then
                If TypeOf Me.Type Is JALBERIO.Common.Types.EnumType Then
                    ' Enum types take the numeric state: text "3" becomes the Integer 3 before
                    ' CreateValue, and text that is not an integer makes Integer.Parse throw. All
                    ' other types receive the text unchanged; a Nothing argument changes nothing.
                    val1 = Integer.Parse(val)
                End If
                moDefValue = CType(CType(MyBase.Type, AbstractType).CreateValue(val1), Value)
                MyBase.Value = moDefValue
            End If
        End Sub


        ''' <summary>
        ''' Same conversion as SetDefault(String), but only the current value changes and
        ''' DefaultValue keeps what it had.
        ''' </summary>
        Public Sub SetValue(ByVal val As String)
            Dim _val As Object = val
            If (val IsNot Nothing) Then
                If TypeOf Me.Type Is JALBERIO.Common.Types.EnumType Then
                    _val = Integer.Parse(val)
                End If
                MyBase.Value = CType(CType(MyBase.Type, AbstractType).CreateValue(_val), Value)
            End If
        End Sub

        Public Overrides ReadOnly Property Direction() As JALBERIO.Common.Items.eDirection
            Get
                Return JALBERIO.Common.Items.eDirection.Undefined
            End Get
        End Property

        Public Overrides ReadOnly Property IsPermanent() As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides ReadOnly Property ItemCategory() As eItemCategory
            Get
                Return eItemCategory.Attribute
            End Get
        End Property

        ''' <summary>
        ''' Explicit interface implementation returning the same field as DefaultValue, typed as
        ''' IValue.
        ''' </summary>
        Private ReadOnly Property AttributeDefaultValue() As IValue Implements IAttribute.DefaultValue
            Get
                Return moDefValue
            End Get
        End Property

        Public Overridable Function GetRawValue() As Byte() Implements IAttribute.GetRawValue
            Return Converter.ValueToRaw(Me, True)
        End Function

        ''' <summary>
        ''' None here; BehaviorAttribute overrides it to Behavior and HWAttribute to
        ''' DeviceDependent.
        ''' </summary>
        Public Overridable ReadOnly Property AttributeType() As JALBERIO.Common.Objects.eAttributeType Implements IAttribute.AttributeType
            Get
                Return JALBERIO.Common.Objects.eAttributeType.None
            End Get
        End Property

#End Region ' Functions

    End Class

End Namespace
