' Reads the header fields from an XML element into a new ApplicationHeader, using the same
' element-name constants that the base class's shared Save writes, so a saved header can be read
' back.
Imports JALBERIO.Common.Utilities
Imports System.Xml

Namespace JALBERIO.FX.Applications

    ''' <summary>
    ''' ApdApplicationHeaderBuilder builds ApplicationHeader from xml node.
    ''' </summary>
    Public Class ApdApplicationHeaderBuilder
        Inherits ApplicationHeaderBuilder

        ''' <summary>
        ''' Builds the ApplicationHeader based on information provided in header node.
        ''' </summary>
        ''' <param name="elem">Header XmlElement</param>
        ''' <returns>ApplicationHeader</returns>
        Public Overrides Function Build(ByVal elem As XmlElement) As ApplicationHeader
            Dim header As ApplicationHeader = Nothing
            Dim code, description, device, fwVersion, group, model As String
            ' Any child element that is missing yields an empty string rather than Nothing.
            Dim name As String = XMLUtility.GetElementValue(elem, XML_NAME, "")
            code = XMLUtility.GetElementValue(elem, XML_CODE, "")
            group = XMLUtility.GetElementValue(elem, XML_GROUP, "")
            Dim tool, unitSystem As String
            Dim user As String = XMLUtility.GetElementValue(elem, XML_USER, "")
            tool = XMLUtility.GetElementValue(elem, XML_TOOL, "")
            description = XMLUtility.GetElementValue(elem, XML_DESCRIPTION, "")
            model = XMLUtility.GetElementValue(elem, XML_MODEL, "")
            device = XMLUtility.GetElementValue(elem, XML_DEVICE, "")
            fwVersion = XMLUtility.GetElementValue(elem, XML_FWVERSION, "")
            ' The unit system is the only field with a non-empty default, "SI", when the element
            ' is absent.
            unitSystem = XMLUtility.GetElementValue(elem, XML_UNIT, "SI")
            ' All arguments are strings, so the compiler cannot catch a swap; the order here must
            ' match the constructor's parameter order, which differs from the read order above.
            header = New ApplicationHeader(name, group, model, description, user, code, tool, unitSystem, device, fwVersion)
            Return header
        End Function

    End Class

End Namespace
