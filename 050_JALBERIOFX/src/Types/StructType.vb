' Describes structured variable types built from an ordered list of fields, each of which is
' either native or itself a nested structure. A structure's size is the sum of its field sizes,
' recursing through nested fields, so the byte count follows the native widths of all leaf fields.
' IsArray treats a structure as an array when every field has the same type ID. Structures always
' report region 0 and no invalid value.
Imports JALBERIO.FX.Interfaces
Imports JALBERIO.FX.Types


Namespace JALBERIO.FX.Types
	Public Class StructType
		Inherits VariableType
		'-------------------------------------------------------------------------------
#Region "Delcarations"
		Private moFields As Fields
#End Region

#Region "Constantes"
		Private Const STRUCT_N2REGION As Byte = 0
#End Region

		'-------------------------------------------------------------------------------
#Region "Constructors"
		Public Sub New(ByVal name As String, ByVal ID As String, ByVal factor As Byte)
			MyBase.New(name, ID, factor)
		End Sub

		Public Sub New(ByVal name As String, ByVal index As Integer, ByVal factor As Byte)
			MyBase.New(name, index, factor)
		End Sub

		Public Sub New(ByVal name As String, ByVal ID As String, ByVal factor As Byte, ByVal fields As Fields)
			MyBase.New(name, ID, factor)
			moFields = fields
		End Sub

		Public Sub New(ByVal name As String, ByVal index As Integer, ByVal factor As Byte, ByVal fields As Fields)
			MyBase.New(name, index, factor)
			moFields = fields
		End Sub
#End Region

		'-------------------------------------------------------------------------------
#Region "Public properties"
		Public ReadOnly Property Fields() As Fields
			Get
				Return (moFields)
			End Get
		End Property

		''' <summary>
		''' Reads the first field's type ID as the reference, so Fields must hold at least one
		''' entry; a structure with a single field counts as an array.
		''' </summary>
		Public ReadOnly Property IsArray() As Boolean
			Get
				IsArray = True
				Dim sTypeID As String = moFields.Item(0).TypeID ' Init
				For Each oField As Field In moFields
					If oField.TypeID <> sTypeID Then
						IsArray = False
						Return IsArray
					End If
				Next
			End Get
		End Property

#Region "Overriden Property"
		Public Overrides ReadOnly Property NativeType() As JALBERIO.FX.Interfaces.eNativeType
			Get
				Return (eNativeType.Struct)
			End Get
		End Property

		''' <summary>
		''' Zero when no fields were given; otherwise sums the size of each field. For example,
		''' Float, UN2 and Enumeration fields give 4 + 2 + 1 = 7.
		''' </summary>
		Public Overrides ReadOnly Property Size() As Short
			Get
				Dim sh As Short
				If moFields IsNot Nothing Then
					For Each oField As Field In moFields
						sh += oField.Size
					Next
				End If
				Size = sh
			End Get
		End Property

		Public Overrides ReadOnly Property N2Region() As Byte
			Get
				Return (STRUCT_N2REGION)
			End Get
		End Property

		Public Overrides ReadOnly Property ExistInvalid() As Boolean
			Get
				Return (False)
			End Get
		End Property
#End Region
#End Region

	End Class

	Public Class Fields
		Inherits CollectionBase

#Region "Default Methods"
		Public Sub Add(ByVal field As Field)
			Me.InnerList.Add(field)
		End Sub

		Public Default ReadOnly Property ITEM(ByVal iIndex As Integer) As Field
			Get
				Return (CType(InnerList(iIndex), Field))
			End Get
		End Property
#End Region

	End Class

	Public Class Field
		'-------------------------------------------------------------------------------
#Region "Declarations"
		Private msName As String
		Private msTypeID As String
		Private meNativeType As eNativeType
		Private moFields As Fields ' null in case of native
#End Region

		'-------------------------------------------------------------------------------
#Region "Constructor"
		Public Sub New(ByVal name As String, ByVal typeID As String, ByVal nativeType As eNativeType)
			msName = name
			msTypeID = typeID
			meNativeType = nativeType
		End Sub

		Public Sub New(ByVal name As String, ByVal typeID As String, _
			ByVal nativeType As eNativeType, ByVal fields As Fields)
			msName = name
			msTypeID = typeID
			meNativeType = nativeType
			moFields = fields
		End Sub
#End Region

		'-------------------------------------------------------------------------------
#Region "Public Property"
		Public ReadOnly Property Size() As Short
			Get
				Return (pGetSize(meNativeType))
			End Get
		End Property
		Public ReadOnly Property TypeID() As String
			Get
				Return (msTypeID)
			End Get
		End Property

		Public ReadOnly Property Name() As String
			Get
				Return (msName)
			End Get
		End Property
		''' <summary>
		''' Based on whether a nested field list was supplied, not on the native type.
		''' </summary>
		Public ReadOnly Property IsStruct() As Boolean
			Get
				Return (moFields IsNot Nothing)
			End Get
		End Property
		Public ReadOnly Property Fields() As Fields
			Get
				Return (moFields)
			End Get
		End Property
#End Region
#Region "Private Method"
		''' <summary>
		''' Widths per native type: SN1, UN1 and Enumeration give 1; SN2, UN2 and Textual give 2;
		''' Float gives 4. Struct recurses into the nested fields, so it needs the constructor that
		''' supplies them. Any other type shows a message box and returns 0.
		''' </summary>
		Private Function pGetSize(ByVal nativeType As eNativeType) As Short
			Select Case nativeType
				Case eNativeType.SN1, eNativeType.UN1, eNativeType.Enumeration
					Return (1)
				Case eNativeType.SN2, eNativeType.UN2, eNativeType.Textual
					Return (2)
				Case eNativeType.Float
					Return (4)
				Case eNativeType.Struct
					Dim shSize As Short
					For Each oField As Field In moFields
						shSize += oField.Size
					Next
					Return (shSize)
				Case Else
					MsgBox("Field, pGetSize: nativeType not managed")
			End Select
		End Function
#End Region
	End Class
End Namespace
