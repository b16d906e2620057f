' Device-dependent attribute. It keeps a device-dependent string and reports whether that string
' contains "Channel" or "Setup". The string comes from the constructor argument or, when the
' attribute is built from a type, from the type's Name. When built from a struct type, it rebuilds
' its fields as one HWAttribute per struct field, recursively, and each child takes the name of
' its own field type as its string.
Option Explicit On
Option Strict On
Option Infer On

Imports JALBERIO.Common.Types

Namespace JALBERIO.FX.Objects
    ''' <summary>
    ''' HWAttributeClass class
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()> _
    Public Class HWAttribute
        Inherits Attribute
        Implements Items.IHWAttribute

        Public Overrides ReadOnly Property AttributeType() As JALBERIO.Common.Objects.eAttributeType
            Get
                Return JALBERIO.Common.Objects.eAttributeType.DeviceDependent
            End Get
        End Property

#Region "Enumerations"
#End Region ' Enumerations

#Region "Constants"
#End Region ' Constants

#Region "Data Members"

        ''' <summary>
        ''' Substrings that IsChannel and IsSensorSetup search for in msDeviceDependent.
        ''' </summary>
        Private ID_CHANNEL As String = "Channel"
        Private ID_SETUP As String = "Setup"

        Private msDeviceDependent As String

#End Region ' Data Members

#Region "Constructors"

        Public Sub New(ByVal name As String, ByVal visible As Boolean, ByVal fwInfo As FWInfo, ByVal deviceDependent As String)
            MyBase.New(name, visible, fwInfo)
            msDeviceDependent = deviceDependent
        End Sub

#End Region ' Constructors

#Region "Functions"

        Public Sub New(ByVal name As String, ByVal type As JALBERIO.Common.Types.Type, ByVal visible As Boolean, ByVal fwInfo As FWInfo)
            MyBase.New(name, type, visible, fwInfo)
            msDeviceDependent = CType(type, AbstractType).Name
            If TypeOf (type) Is StructType Then
                Dim oStructType As StructType = CType(type, StructType)
                ' The base constructor's fields are replaced by HWAttribute children. They are
                ' numbered from 0 in struct field order, with this attribute as parent.
                MyBase.Fields.Clear()
                Dim index As Integer
                For Each field As Type In oStructType.Fields
                    Dim defaultVal As IValue = Nothing
                    If field.HasDefault = True Then
                        defaultVal = field.Default
                    End If
                    Dim item As JALBERIO.Common.Items.Item = New HWAttribute(field.FieldName, field, visible, fwInfo)

                    item.Parent = Me
                    item.Index = index
                    index += 1
                    MyBase.Fields.Add(CType(item, JALBERIO.Common.Items.IFieldItem))
                Next
            End If
        End Sub

        ''' <summary>
        ''' DeviceDependent readonly property (for common object from db)
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property DeviceDependent() As String Implements Items.IHWAttribute.DeviceDependent
            Get
                Return msDeviceDependent
            End Get
        End Property

        ''' <summary>
        ''' IsChannel property
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property IsChannel() As Boolean Implements Items.IHWAttribute.IsChannel
            Get
                ' InStr finds the text anywhere, so "MainChannel2" counts as a channel. A Nothing
                ' or empty string gives 0 and thus False.
                If InStr(msDeviceDependent, ID_CHANNEL) > 0 Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property

        ''' <summary>
        ''' IsSensorSetup property
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property IsSensorSetup() As Boolean Implements Items.IHWAttribute.IsSensorSetup
            Get
                ' Same substring test with "Setup"; an attribute whose string holds both words is
                ' both channel and sensor setup.
                If InStr(msDeviceDependent, ID_SETUP) > 0 Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property

#End Region ' Functions

    End Class
End Namespace
