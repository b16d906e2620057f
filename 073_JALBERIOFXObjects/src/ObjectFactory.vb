' Defines the abstract base for factories that turn XML object definitions into AppObject
' instances. It keeps the folder holding the definitions, names the XML elements and attributes
' those definitions use, and declares the creation hooks that derived factories override. The base
' CreateInstance and Update return Nothing and CreateProfile does nothing, so a derived factory
' must override them to produce anything. The shared SetObjectItemKeys derives each input and
' output key from the object's Key, so that key must be set before it is called.
Imports JALBERIO.Common.Items

Namespace JALBERIO.FX.Objects


#Region " ObjectFactory "

	''' -----------------------------------------------------------------------
	''' <summary>
	''' ObjectFactory abstract class
	''' </summary>
	''' <remarks>
	'''
	''' </remarks>
	''' -----------------------------------------------------------------------
    Friend MustInherit Class ObjectFactory

#Region " Costants "
        ' Put here all the constants of the objects
        Protected Const XML_ELEM_OBJ_NAME As String = "Name"
        Protected Const XML_ELEM_OBJ_FWID As String = "ID" ' Attribute
        Protected Const XML_ELEM_OBJ_DESC As String = "Description"
        Protected Const XML_ELEM_OBJ_CATEGORY As String = "Category"
        Protected Const XML_ELEM_OBJ_RAM_USAGE As String = "RAMUsage"
        Protected Const XML_ELEM_OBJ_BCK_USAGE As String = "BackupUsage"
        Protected Const XML_ELEM_OBJ_BCK_RAM_USAGE As String = "BackupRAMUsage"
        Protected Const XML_ELEM_OBJ_ATTS As String = "Attributes"
        Protected Const XML_ELEM_OBJ_OUTPUTS As String = "Outputs"
        Protected Const XML_ELEM_OBJ_INPUTS As String = "Inputs"
        ''' <summary>
        ''' XML_ELEM_OBJ_INPS and XML_ELEM_OBJ_INREFS hold the same text, as do XML_ELEM_OBJ_OUTS
        ''' and XML_ELEM_OBJ_OUTREFS, so either name of a pair reads the same element.
        ''' </summary>
        Protected Const XML_ELEM_OBJ_INPS As String = "InReferences"
        Protected Const XML_ELEM_OBJ_OUTS As String = "OutReferences"
        Protected Const XML_ELEM_OBJ_INREFS As String = "InReferences"
        Protected Const XML_ELEM_OBJ_OUTREFS As String = "OutReferences"
        Protected Const XML_ELEM_OBJ_INTVALUES As String = "InternalValues"
        Protected Const XML_ELEM_OBJ_INTVARIABLES As String = "InternalVariables"
        Protected Const XML_ELEM_ATT_UNITS As String = "Units" ' Attribute
        Protected Const XML_ELEM_ATT_TYPES As String = "Types" ' Attribute
        Protected Const XML_ELEM_ITEM_VISIBLE As String = "Visible" ' Attribute
        Protected Const XML_ELEM_ITEM_CDB_POS As String = "CDBOrderinPosition" ' Attribute
        Protected Const XML_ELEM_ITEM_SNVT_ID As String = "SNVTType" ' Attribute
        Protected Const XML_ELEM_ITEM_SNVT As String = "SNVT" ' Attribute
        Protected Const XML_ELEM_INP_MANDATORY As String = "Mandatory" ' Attribute
        Protected Const XML_ELEM_INP_SNVT_LIST As String = "SNVTCompatibilityList" ' Attribute
        Protected Const XML_ATT_INP_IS_EXTENDED As String = "IsExtended" ' Attribute
        ''' <summary>
        ''' XML_ATT_INP_TYPE_DEPENDENT and XML_ATT_OUT_TYPE_DEPENDENT share the text TypeDependent,
        ''' and XML_ATT_KEEP_FLOAT equals XML_ATT_KEEP_FLOAT_STANDARD.
        ''' </summary>
        Protected Const XML_ATT_INP_TYPE_DEPENDENT As String = "TypeDependent"
        Protected Const XML_ELEM_OUT_DDB_POS As String = "DDBOrderinPosition" ' Attribute
        Protected Const XML_ELEM_OUT_SHARING_OFFSET As String = "SharingOffset" ' Attribute
        Protected Const XML_ELEM_OUT_SDB_POS As String = "SDBOrderinPosition" ' Attribute
        Protected Const XML_ELEM_OUT_ADB_POS As String = "ADBOrderinPosition" ' Attribute
        Protected Const XML_ATT_OUT_DISP_WRITABLE As String = "DisplayWritable" ' Attribute
        Protected Const XML_ATT_OUT_DISPLAYABLE As String = "IsDisplayable" ' Attribute
        Protected Const XML_ATT_OUT_POWER_SAVED As String = "IsPowerSaved" ' Attribute
        Protected Const XML_ATT_OUT_TYPE_DEPENDENT As String = "TypeDependent" ' Attribute
        Protected Const XML_ATT_TOOL_ONLY As String = "ToolOnly" ' Attribute
        Protected Const XML_ATT_DEVICE_DEPENDENT As String = "DeviceDependent" ' Attribute
        Protected Const XML_ATT_UNIT_DEPENDENT As String = "UnitDependent" ' Attribute
        Protected Const XML_ATT_UNIT_DIFFERENTIAL As String = "Differential" ' Attribute
        Protected Const XML_ATT_KEEP_FLOAT As String = "KeepFloatStandard" ' Attribute
        Protected Const XML_ELEM_FIELDS As String = "Fields"
        Protected Const XML_ELEM_ATT_MIN As String = "Min"
        Protected Const XML_ELEM_ATT_MAX As String = "Max"
        Protected Const XML_ELEM_ATT_DEF_VALUES As String = "DefaultValues"
        Protected Const XML_ELEM_ATT_MIN_VALUES As String = "MinValues"
        Protected Const XML_ELEM_ATT_MAX_VALUES As String = "MaxValues"
        Protected Const XML_ATT_KEEP_FLOAT_STANDARD As String = "KeepFloatStandard"
        Protected Const XML_ELEM_ATT_DEFAULT_VALUE As String = "DefaultValue"
        ''' <summary>
        ''' XML names are case-sensitive, so this lowercase-v spelling matches a different element
        ''' than XML_ELEM_ATT_DEFAULT_VALUE; both spellings are listed.
        ''' </summary>
        Protected Const XML_ELEM_ATT_DEFAULT_VALUE_1 As String = "Defaultvalue"
        Protected Const XML_ELEM_VALUE As String = "Value"

        Protected Const FIRST_INP_OFFSET As Integer = 3
        Protected Const OBJ_ITEM_SIZE As Byte = 2
        Protected Const EXTENDED_OBJ_ITEM_SIZE As Byte = 3

        Protected Const PLC_PARTIAL_RESULT_NAME As String = "PartialResult"
        Protected Const XML_ELEM_OBJ_USERNAME As String = "UserName"
        Protected Const XML_ELEM_OBJ_KEY As String = "Key"


#End Region


#Region " Fields "

        ' The directory in which find XML definitions
        Private msPath As String

#End Region

#Region " Constructors "

        ''' <summary>
        ''' The path is stored as given; nothing here checks that it exists, and DataFolder returns
        ''' it unchanged for the life of the factory.
        ''' </summary>
        Public Sub New(ByVal path As String)
            msPath = path
        End Sub

#End Region

#Region " Properties "

        ''' <summary>
        ''' Data folder where obect definitions are stored
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks>
        ''' </remarks>
        Public ReadOnly Property DataFolder() As String
            Get
                Return msPath
            End Get
        End Property

#End Region

#Region " Methods "

        ''' <summary>
        ''' Create new instance of described object
        ''' </summary>
        ''' <param name="swID">Firmware ID of the object to be created</param>
        ''' <param name="el">XmlElement</param>
        ''' <returns></returns>
        ''' <remarks>
        ''' </remarks>
        Public Overridable Function CreateInstance(ByVal swID As String, ByVal el As System.Xml.XmlElement) As AppObject
            ' The base version builds nothing, so a caller gets Nothing whenever a derived factory
            ' does not override this.
            Return Nothing
        End Function

        ''' <summary>
        ''' Create Profile of the object
        ''' </summary>
        ''' <param name="appObj"></param>
        ''' <param name="el"></param>
        ''' <remarks>
        ''' </remarks>
        Public Overridable Sub CreateProfile(ByVal appObj As AppObject, ByVal el As System.Xml.XmlElement)
        End Sub

        ''' <summary>
        ''' Create new instance of described object copying values from a template
        ''' </summary>
        ''' <param name="templateObj">AppObject</param>
        ''' <param name="el">XmlElement</param>
        ''' <returns></returns>
        ''' <remarks>
        ''' </remarks>
        Public Overridable Function Update(ByVal templateObj As AppObject, ByVal el As System.Xml.XmlElement) As AppObject
            ' Like CreateInstance, the base Update ignores the template and returns Nothing.
            Return Nothing
        End Function

        ''' <summary>
        ''' Set the keys of the object items
        ''' </summary>
        ''' <param name="appObj"></param>
        ''' <remarks>
        ''' </remarks>
        Friend Shared Sub SetObjectItemKeys(appObj As AppObject)
            ' Each collection is checked for Nothing, so an object without inputs or outputs is
            ' skipped rather than failing; appObj itself must not be Nothing.
            If (appObj.Inputs IsNot Nothing) Then
                For Each inp As Input In appObj.Inputs
                    ' The key joins the object key, a direction tag and the item name: object key
                    ' Obj1 and input Start give Obj1\RIN\Start. Two inputs with the same name get
                    ' the same key, and Inputs.ItemByKey then returns the first of them.
                    inp.Key = appObj.Key & "\RIN\" & inp.Name
                Next
            End If
            If (appObj.Outputs IsNot Nothing) Then
                For Each oup As Output In appObj.Outputs
                    ' Outputs use the ROU tag, so an input and an output with the same name still
                    ' get different keys, e.g. Obj1\ROU\Start.
                    oup.Key = appObj.Key & "\ROU\" & oup.Name
                Next
            End If
        End Sub

#End Region

    End Class

#End Region


End Namespace
