Imports JALBERIO.Common.Items
Imports JALBERIO.FX.Compilers.Objects
Imports JALBERIO.FX.Compilers.Objects.Interfaces

Namespace Objects

    ''' <summary>
    ''' Reads the VAV testing table the host sends: one Object element (FwID, TestMode) per box
    ''' flow test object, holding an Item element (Key, Name, Direction, Permanent) for each point
    ''' wired to it, in table order. References and type IDs come from the compile dictionary.
    ''' </summary>
    Public Class CompilingInfoBuilder

        Private Const XML_OBJECT_ELEM As String = "Object"
        Private Const XML_ITEM_ELEM As String = "Item"
        Private Const XML_FWID_ATTR As String = "FwID"
        Private Const XML_TEST_MODE_ATTR As String = "TestMode"
        Private Const XML_KEY_ATTR As String = "Key"
        Private Const XML_NAME_ATTR As String = "Name"
        Private Const XML_DIRECTION_ATTR As String = "Direction"
        Private Const XML_PERMANENT_ATTR As String = "Permanent"

        Private moTestingTable As Xml.XmlElement
        Private moCompilingInfo As CompileDictionary

        Public Sub New(ByVal testingTable As Xml.XmlElement, ByVal compilingInfo As CompileDictionary)
            moTestingTable = testingTable
            moCompilingInfo = compilingInfo
        End Sub

        Public Function BuildCompilingInfo() As List(Of IObjectCompilingInfo)
            Dim objsInfo As New List(Of IObjectCompilingInfo)
            Dim objInfo As ObjectCompilingInfo
            Dim key As String

            For Each objElem As Xml.XmlElement In moTestingTable.SelectNodes(XML_OBJECT_ELEM)
                objInfo = New ObjectCompilingInfo(CShort(objElem.GetAttribute(XML_FWID_ATTR)), CShort(objElem.GetAttribute(XML_TEST_MODE_ATTR)))

                For Each itemElem As Xml.XmlElement In objElem.SelectNodes(XML_ITEM_ELEM)
                    key = itemElem.GetAttribute(XML_KEY_ATTR)
                    objInfo.Items.Add(New ItemCompilingInfo(moCompilingInfo.GetReference(key), _
                      itemElem.GetAttribute(XML_NAME_ATTR), _
                      moCompilingInfo.GetItemType(key), _
                      CType([Enum].Parse(GetType(eDirection), itemElem.GetAttribute(XML_DIRECTION_ATTR)), eDirection), _
                      itemElem.GetAttribute(XML_PERMANENT_ATTR) = "1"))
                Next

                objsInfo.Add(objInfo)
            Next

            Return objsInfo
        End Function

    End Class

End Namespace
