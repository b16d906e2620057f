Imports JALBERIO.Common.Utilities
Imports System.Xml

Namespace JALBERIO.FX.Applications

    ''' <summary>
    ''' ApplicationHeaderBuilder builds ApplicationHeader.
    ''' </summary>
    Public MustInherit Class ApplicationHeaderBuilder
        ''' <summary>
        ''' xml leaf for application name.
        ''' </summary>
        Protected Const XML_NAME As String = "Name"

        ''' <summary>
        ''' xml leaf for application group (industry).
        ''' </summary>
        Protected Const XML_GROUP As String = "Group"

        ''' <summary>
        ''' xml leaf for application code.
        ''' </summary>
        Protected Const XML_CODE As String = "Code"

        ''' <summary>
        ''' xml leaf for application User.
        ''' </summary>
        Protected Const XML_USER As String = "User"

        ''' <summary>
        ''' xml leaf for application Tool like ZFCAA, ATV applications.
        ''' </summary>
        Protected Const XML_TOOL As String = "Tool"

        ''' <summary>
        ''' xml leaf for application description.
        ''' </summary>
        Protected Const XML_DESCRIPTION As String = "Description"

        ''' <summary>
        ''' xml leaf for application model.
        ''' </summary>
        Protected Const XML_MODEL As String = "Model"

        ''' <summary>
        ''' xml leaf for device.
        ''' </summary>
        Protected Const XML_DEVICE As String = "Device"

        ''' <summary>
        ''' xml leaf for firmware version.
        ''' </summary>
        Protected Const XML_FWVERSION As String = "FWVersion"

        ''' <summary>
        ''' xml leaf for UnitSystem.
        ''' </summary>
        Protected Const XML_UNIT As String = "UnitSystem"

        ''' <summary>
        ''' Each subclass reads the header leaves from the given element and returns a new
        ''' ApplicationHeader.
        ''' </summary>
        Public MustOverride Function Build(ByVal elem As System.Xml.XmlElement) As ApplicationHeader

        ''' <summary>
        ''' The "Header" element is created by doc but never appended to it. Only its children are
        ''' returned, so the caller must attach them.
        ''' </summary>
        Public Shared Function Save(ByVal doc As XmlDocument, ByVal header As ApplicationHeader) As System.Xml.XmlNodeList
            Dim nodeH As XmlNode

            nodeH = doc.CreateNode(XmlNodeType.Element, "Header", "")
            ' Leaves are written in this order, but readers look them up by name, so the order
            ' does not affect reading.
            XMLUtility.AddNode(doc, nodeH, XML_NAME, header.Name)
            XMLUtility.AddNode(doc, nodeH, XML_GROUP, header.Group)
            XMLUtility.AddNode(doc, nodeH, XML_MODEL, header.Model)
            XMLUtility.AddNode(doc, nodeH, XML_DESCRIPTION, header.Description)
            XMLUtility.AddNode(doc, nodeH, XML_USER, header.User)
            XMLUtility.AddNode(doc, nodeH, XML_CODE, header.Code)
            XMLUtility.AddNode(doc, nodeH, XML_TOOL, header.Tool)
            XMLUtility.AddNode(doc, nodeH, XML_DEVICE, header.Device)
            XMLUtility.AddNode(doc, nodeH, XML_FWVERSION, header.FWVersion)
            ' UnitSystem is written as text. ApdApplicationHeaderBuilder reads it back as a string
            ' and uses SI when the leaf is absent.
            XMLUtility.AddNode(doc, nodeH, XML_UNIT, header.UnitSystem.ToString())
            Return nodeH.ChildNodes
        End Function

    End Class

End Namespace
