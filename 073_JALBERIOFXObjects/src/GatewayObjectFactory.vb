' Native object factory whose objects take their inputs and outputs from each instance's XML
' rather than from the template. CreateProfile gives the template an empty profile. Update clones
' the template, builds new Outputs and Inputs from the element's children, and attaches them. It
' also sets the user name and key read from the same element.
Option Explicit On
Option Strict On
Option Infer On

Imports JALBERIO.Common.Types

Namespace JALBERIO.FX.Objects
    ''' <summary>
    ''' GatewayObjectFactory class
    ''' </summary>
    ''' <remarks></remarks>
    Friend Class GatewayObjectFactory
        Inherits NativeObjectFactory

#Region "Data Members"
#End Region ' Data Members

#Region "Constructors"

        Public Sub New(ByVal path As String)
            MyBase.New(path)
        End Sub

        Public Sub New(ByVal path As String, ByVal typeBuilder As JALBERIO.FX.Types.TypeBuilderEx)
            MyBase.New(path, typeBuilder)
            ' Update builds output types with moTypeBuilder, which this constructor sets and the
            ' single-argument constructor does not.
            moTypeBuilder = typeBuilder
        End Sub
#End Region ' Constructors

#Region "Functions"

        Public Overrides Sub CreateProfile(ByVal appObj As AppObject, ByVal oEl As Xml.XmlElement)
            Dim oProfile As New ObjectProfile(New Inputs(), New Outputs(), Nothing)
            appObj.AttachProfile(oProfile)
        End Sub

        Public Overrides Function Update(ByVal templateObj As AppObject, ByVal el As System.Xml.XmlElement) As AppObject
            Dim objName As String = Nothing
            Dim oOutputs As Outputs = New Outputs
            Dim oInputs As Inputs = New Inputs
            Dim objKey As String = ""
            Dim oNativeObject As NativeObject = CType(templateObj.Clone(), NativeObject)
            ' Comment nodes are skipped, and child elements with other names are ignored.
            For Each subNode As Xml.XmlNode In el.ChildNodes
                If subNode.NodeType <> Xml.XmlNodeType.Comment Then
                    Select Case subNode.Name
                        Case XML_ELEM_OBJ_USERNAME
                            ' objName stays Nothing when the element has no user-name child.
                            objName = subNode.FirstChild.Value

                        Case XML_ELEM_OBJ_OUTPUTS
                            For Each outSubNode As Xml.XmlNode In subNode.ChildNodes
                                If outSubNode.NodeType = Xml.XmlNodeType.Comment Then Continue For
                                Dim soutNode As Xml.XmlNode = outSubNode.SelectSingleNode("SNVT_Type")
                                ' An output without an SNVT_Type child uses type code "51".
                                Dim sSNVTType As String = "51" 'SNVT base
                                If (soutNode IsNot Nothing) Then
                                    sSNVTType = soutNode.FirstChild.Value
                                End If
                                Dim moOutput As Output = New Output(outSubNode.Name, moTypeBuilder.Build(sSNVTType), True)
                                ' Displayable and DisplayWritable are set whenever the XML
                                ' attribute is present, whatever its value.
                                If (outSubNode.Attributes(XML_ATT_OUT_DISPLAYABLE) IsNot Nothing) Then
                                    moOutput.Displayable = True
                                End If
                                If (outSubNode.Attributes(XML_ATT_OUT_DISP_WRITABLE) IsNot Nothing) Then
                                    moOutput.DisplayWritable = True
                                End If
                                oOutputs.Add(moOutput)
                            Next

                        Case XML_ELEM_OBJ_INPUTS
                            For Each inSubNode As Xml.XmlNode In subNode.ChildNodes
                                Dim sInpNode As Xml.XmlNode = inSubNode.SelectSingleNode("SNVT_List")
                                ' An input with no SNVT_List, or an empty one, gets an empty list
                                ' string.
                                Dim sSNVTList As String = ""
                                If (sInpNode IsNot Nothing) Then
                                    If (sInpNode.FirstChild IsNot Nothing) Then
                                        sSNVTList = sInpNode.FirstChild.Value
                                    End If
                                End If
                                Dim oInput As Input = New Input(inSubNode.Name, True, sSNVTList, False, New FWInfo(JALBERIO.Common.Objects.eFwDBType.EepromOrBackup, 2, 0), False)
                                oInputs.Add(oInput)
                            Next

                        Case XML_ELEM_OBJ_KEY
                            objKey = subNode.FirstChild.Value
                    End Select
                End If
            Next
            ' The new profile replaces whatever the clone carried over from the template.
            ' SetObjectItemKeys runs last, once the inputs, outputs, name and key are in place.
            oNativeObject.AttachProfile(New ObjectProfile(oInputs, oOutputs, Nothing))
            oNativeObject.UserName = objName
            oNativeObject.Key = objKey
            ObjectFactory.SetObjectItemKeys(oNativeObject)

            Return oNativeObject
        End Function

#End Region ' Functions

    End Class
End Namespace
