' Extends the hardware object factory. CreateInstance lets the base build an HWObject from the XML
' element. It then copies that object's name, description, icon, category, FW dimension and FW ID,
' with the given swID, into a new FailRelObject and returns that instead.
Option Explicit On
Option Strict On
Option Infer On

Imports System.Xml

Namespace JALBERIO.FX.Objects
    ''' <summary>
    ''' FailRelFactory class
    ''' </summary>
    ''' <remarks></remarks>
    Friend Class FailRelHwObjectFactory
        Inherits HwObjectFactory

#Region "Constructors"

        Public Sub New(ByVal path As String)
            MyBase.New(path)
        End Sub

        Public Sub New(ByVal path As String, ByVal typeBuilder As JALBERIO.FX.Types.TypeBuilderEx)
            MyBase.New(path, typeBuilder)
        End Sub

#End Region ' Constructors

#Region "Functions"

        Public Overrides Function CreateInstance(ByVal swID As String, ByVal el As System.Xml.XmlElement) As AppObject
            ' The cast holds because HwObjectFactory.CreateInstance returns an HWObject.
            Dim oHWObject As HWObject = CType(MyBase.CreateInstance(swID, el), HWObject)
            Dim failObj As FailRelObject = New FailRelObject(oHWObject.Name, oHWObject.Description, oHWObject.ObjIcon, swID, oHWObject.Category, oHWObject.FWDimension, oHWObject.FwID)
            Return failObj
        End Function

#End Region ' Functions

    End Class
End Namespace
