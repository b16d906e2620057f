' Factory for HWObject instances. CreateInstance lets NativeObjectFactory build a NativeObject. It
' then creates a new HWObject from that object's name, description, icon, category, FW dimension
' and FW ID, plus the given swID. Only these values carry over; the NativeObject itself is not
' returned.
Option Explicit On
Option Strict On
Option Infer On

Imports System.Xml

Namespace JALBERIO.FX.Objects
    ''' <summary>
    ''' HwObjectFactory class
    ''' </summary>
    ''' <remarks></remarks>
    Friend Class HwObjectFactory
        Inherits NativeObjectFactory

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
            Dim nativeObj As NativeObject = CType(MyBase.CreateInstance(swID, el), NativeObject)
            Dim hwObj As HWObject = New HWObject(nativeObj.Name, nativeObj.Description, nativeObj.ObjIcon, swID, nativeObj.Category, nativeObj.FWDimension, nativeObj.FwID)
            Return hwObj
        End Function

#End Region ' Functions

    End Class
End Namespace
