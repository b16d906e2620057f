' Turns the InReferences and OutReferences lists of an MCR profile into DeviceNVs for the
' DeviceProfileBuilder pipeline. Each child element becomes one NV named after that element.
' Inputs carry no type, while outputs take the type built from their SNVTType text.
Imports System.Text.Encoding
Imports System.Xml
Imports JALBERIO.Common.Items
Imports JALBERIO.Common.Types
Imports JALBERIO.FX.Types

Namespace JALBERIO.FX.Profiles
    ''' <summary>
    '''     Represents the class responsible for parsing MCR profile files.
    ''' </summary>
    Public Class McrDeviceProfileBuilder
        Inherits DeviceProfileBuilder

#Region " Constants "

        ' Item names
        Private Const XML_ELEM_SNVT_TYPE As String = "SNVTType"

#End Region

#Region " Constructors "

        ''' <summary>
        '''     Constructor
        ''' </summary>
        Sub New(ByVal typeBuilder As TypeBuilderEx)
            MyBase.New(typeBuilder)
        End Sub

        ''' <summary>
        '''     Constructor
        ''' </summary>
        ''' <param name="typeBuilder">TypeBuilder</param>
        Sub New(ByVal typeBuilder As TypeBuilderEx, _
                ByVal devAppKey As String)
            MyBase.New(typeBuilder)
            ' Calls the one-argument base constructor and then stores the key itself, which gives
            ' the same state as the base two-argument constructor.
            msDevAppKey = devAppKey
        End Sub

#End Region

#Region " Protected functionality "

        ''' <summary>
        '''     Builds NVs (inputs and outputs)
        '''     for device profile.
        ''' </summary>
        ''' <param name="profile"></param>
        ''' <param name="el"></param>
        Protected Overrides Sub BuildProfileItems(ByVal profile As DeviceProfile, _
                                                  ByVal el As XmlElement)
            Dim NetworkVariable As DeviceNV
            Dim snvtType As JALBERIO.Common.Types.Type
            Dim selfDocString As String
            Dim itemName As String
            Dim itemNode As XmlNode

            ' The container's element name picks the direction; an element with any other name
            ' adds nothing.
            If el.Name = XML_ELEM_OBJ_INPS Then

                For Each itemNode In el.ChildNodes
                    ' Non-element children, such as comments or whitespace, are skipped.
                    If itemNode.NodeType = XmlNodeType.Element Then
                        itemName = itemNode.Name

                        ' Input NVs start with no type and HasFixedType False, so the base
                        ' pSetValues later leaves their value untouched.
                        NetworkVariable = New DeviceNV(itemName, eDirection.Input, Nothing)
                        NetworkVariable.HasFixedType = False
                        profile.AddItem(NetworkVariable)

                    End If
                Next


            ElseIf el.Name = XML_ELEM_OBJ_OUTS Then

                For Each itemNode In el.ChildNodes
                    If itemNode.NodeType = XmlNodeType.Element Then
                        itemName = itemNode.Name
                        ' Every output element must contain an SNVTType element with text; the
                        ' shared type builder turns that self-documentation string into a type.
                        selfDocString = itemNode.SelectSingleNode(XML_ELEM_SNVT_TYPE).FirstChild.Value
                        snvtType = moSNVTTypeBuilder.Build(selfDocString)

                        NetworkVariable = New DeviceNV(itemName, eDirection.Output, snvtType, False)
                        ' The type counts as fixed only when the builder returned one.
                        NetworkVariable.HasFixedType = (snvtType IsNot Nothing)
                        profile.AddItem(NetworkVariable)

                    End If
                Next
            End If
        End Sub

#End Region

    End Class
End Namespace
