' Helpers that create XML elements and attributes through a given XmlDocument and attach them to a
' parent node, returning the new node so calls can build nested structure. The document passed in
' must own fatherNode, since XmlDocument rejects nodes created by another document.
Imports System.Xml
Imports System.Xml.XPath

Namespace JALBERIO.FX

    Public Enum eCDBApplicationFormat
        Standalone
        StandaloneEx
        Distributed
    End Enum

    Public Enum eDirection
        Input
        Output
        Undefined
    End Enum

    Public Class XmlManager
        Public Shared Function AddRoot(ByVal xmlDoc As XmlDocument, ByVal rootName As String) As XmlElement
            Dim newNode As XmlElement = xmlDoc.CreateElement(rootName)
            ' An XmlDocument allows one document element, so a second call on the same document
            ' throws.
            xmlDoc.AppendChild(newNode)
            Return newNode
        End Function
        Public Shared Function AddNode(ByVal xmlDoc As XmlDocument, ByVal fatherNode As XmlNode, ByVal nodeName As String) As XmlElement
            Dim newNode As XmlElement = xmlDoc.CreateElement(nodeName)
            fatherNode.AppendChild(newNode)
            Return newNode
        End Function

        Public Shared Function AddNode(ByVal xmlDoc As XmlDocument, ByVal fatherNode As XmlNode, ByVal nodeName As String, ByVal nodeValue As String) As XmlElement
            Dim newNode As XmlElement = xmlDoc.CreateElement(nodeName)
            ' Nothing leaves the element empty instead of adding a text node.
            If Not nodeValue Is Nothing Then
                newNode.InnerText = nodeValue
            End If
            fatherNode.AppendChild(newNode)
            Return newNode
        End Function

        Public Shared Function AddAttribute(ByVal xmlDoc As XmlDocument, ByVal node As XmlNode, ByVal attName As String, ByVal attValue As String) As XmlAttribute
            Dim newAtt As XmlAttribute = xmlDoc.CreateAttribute(attName)
            newAtt.InnerText = attValue
            ' Appending an attribute whose name is already present replaces the earlier one.
            node.Attributes.Append(newAtt)
            Return newAtt
        End Function
    End Class
End Namespace
