' Defines enumeration variable types whose values are resolved against an ordered collection of
' named states, together with the State, AttributeState and States classes that hold them. An
' EnumType always reports a size of one byte and region 7. Its state list comes from the
' constructor and is searched linearly by CurrentState, InvalidState and ExistInvalid, and each of
' these acts on the first match. A state counts as invalid by its name or by its value, so the
' invalid marker is recognised either way. AttributeState extends State with a raw byte and an
' index.
Imports JALBERIO.FX.Interfaces
Imports JALBERIO.FX.Types


Namespace JALBERIO.FX.Types
	Public Class EnumType
		Inherits VariableType
		'-------------------------------------------------------------------------------
#Region "Declarations"
		Private moStates As States
#End Region

#Region "Constants"
		Private Const ENUM_N2REGION As Byte = 7
		Private Const ENUM_SIZE As Short = 1
#End Region

		'-------------------------------------------------------------------------------
#Region "Constructors"
		Public Sub New(ByVal Name As String, ByVal ID As String, ByVal Factor As Byte)
			MyBase.New(Name, ID, Factor)
		End Sub

		Public Sub New(ByVal Name As String, ByVal Index As Integer, ByVal Factor As Byte)
			MyBase.New(Name, Index, Factor)
		End Sub

		''' <summary>
		''' Only the constructors that take States set the list; the other two leave moStates
		''' Nothing, and the state searches below need a list to iterate.
		''' </summary>
		Public Sub New(ByVal Name As String, ByVal ID As String, ByVal Factor As Byte, ByVal States As States)
			MyBase.New(Name, ID, Factor)
			moStates = States
		End Sub

		Public Sub New(ByVal Name As String, ByVal Index As Integer, ByVal Factor As Byte, ByVal States As States)
			MyBase.New(Name, Index, Factor)
			moStates = States
		End Sub
#End Region

		'-------------------------------------------------------------------------------
#Region "Public Properties"
		Public ReadOnly Property States() As States
			Get
				Return (moStates)
			End Get
		End Property
#End Region

		'-------------------------------------------------------------------------------
#Region "Public Overriden Properties"
		Public Overrides ReadOnly Property NativeType() As JALBERIO.FX.Interfaces.eNativeType
			Get
				Return (eNativeType.Enumeration)
			End Get
		End Property

		Public Overrides ReadOnly Property Size() As Short
			Get
				Return (ENUM_SIZE)
			End Get
		End Property

		Public Overrides ReadOnly Property N2Region() As Byte
			Get
				Return (ENUM_N2REGION)
			End Get
		End Property

		''' <summary>
		''' Scans the states and stops at the first one flagged invalid; an empty list gives False.
		''' </summary>
		Public Overrides ReadOnly Property ExistInvalid() As Boolean
			Get
				ExistInvalid = False
				For Each oState As State In moStates
					If oState.IsInvalid = True Then
						ExistInvalid = True
						Exit Property
					End If
				Next
			End Get
		End Property
#End Region
		'-------------------------------------------------------------------------------
#Region "Public Sub"
		''' <summary>
		''' Linear search by numeric value; the first state with that value wins, and Nothing is
		''' returned when none matches.
		''' </summary>
		Public Function CurrentState(ByVal val As Short) As State
			Dim oState As State

			For Each oState In moStates
				If oState.Value = val Then Return oState
			Next

			' Means the given value is out of range
		End Function

		''' <summary>
		''' Returns the first state whose IsInvalid is True, so when several states are invalid only
		''' the earliest one in the list is reported.
		''' </summary>
		Public Function InvalidState() As State
			For Each oState As State In moStates
				If oState.IsInvalid = True Then
					Return (oState)
				End If
			Next
			'If no state is invalid => return nothing
		End Function
#End Region
		'-------------------------------------------------------------------------------
	End Class




	Public Class State
		'-------------------------------------------------------------------------------
#Region "Declarations"
		Private msName As String
		Private mshValue As Short
#End Region

#Region "Constants"
		Const INVALID_NAME As String = "Invalid"
		Const INVALID_VALUE As Byte = 255
#End Region

		'-------------------------------------------------------------------------------
#Region "Constructor"
		Public Sub New(ByVal name As String, ByVal value As Short)
			msName = name
			mshValue = value
		End Sub
#End Region

		'-------------------------------------------------------------------------------
#Region "Public Properties"
		Public ReadOnly Property Name() As String
			Get
				Return (msName)
			End Get
		End Property

		Public ReadOnly Property Value() As Short
			Get
				Return (mshValue)
			End Get
		End Property

		''' <summary>
		''' True when either the name is "Invalid" or the value is 255. For example, ("Off", 255)
		''' and ("Invalid", 0) are both invalid, while ("Off", 0) is not.
		''' </summary>
		Public ReadOnly Property IsInvalid() As Boolean
			Get
				If msName = INVALID_NAME Or mshValue = INVALID_VALUE Then
					Return (True)
				Else : Return (False)
				End If
			End Get
		End Property
#End Region
	End Class

	Public Class AttributeState
		Inherits State
		'-------------------------------------------------------------------------------
#Region "Declarations"
		''' <summary>
		''' Both bytes stay 0 when the matching constructor arguments are left out.
		''' </summary>
		Private mbtRawValue As Byte
		Private mbtIndex As Byte
#End Region

		'-------------------------------------------------------------------------------
#Region "Constructor"
		Public Sub New(ByVal name As String, ByVal val As Short)
			MyBase.New(name, val)
		End Sub

		Public Sub New(ByVal name As String, ByVal val As Short, ByVal index As Byte)
			MyBase.New(name, val)
			mbtIndex = index
		End Sub

		Public Sub New(ByVal name As String, ByVal val As Short, ByVal rawValue As Byte, ByVal index As Byte)
			MyBase.New(name, val)
			mbtRawValue = rawValue
			mbtIndex = index
		End Sub
#End Region

		'-------------------------------------------------------------------------------
#Region "Public Property"
		''' <summary>
		''' Converts the numeric Value to its decimal text, so a state with value 12 gives "12".
		''' </summary>
		Public ReadOnly Property TypeID() As String
			Get
				Return (Value)
			End Get
		End Property

		Public ReadOnly Property RawValue() As Byte
			Get
				Return (mbtRawValue)
			End Get
		End Property

		Public ReadOnly Property Index() As Byte
			Get
				Return (mbtIndex)
			End Get
		End Property
#End Region

	End Class

	''' <summary>
	''' Typed list of State objects; the two default properties let callers look up a state by
	''' position or by name.
	''' </summary>
	Public Class States
		Inherits CollectionBase

#Region "Default Methods"
		Public Sub Add(ByVal oState As State)
			Me.InnerList.Add(oState)
		End Sub

		Public Default ReadOnly Property ITEM(ByVal iIndex As Integer) As State
			Get
				Return (CType(InnerList(iIndex), State))
			End Get
		End Property
#End Region

#Region "Additional Methods"
		''' <summary>
		''' Returns the first state whose name matches exactly, or Nothing when none does.
		''' </summary>
		Public Default ReadOnly Property Item(ByVal name As String) As State
			Get
				Dim oState As State
				For index As Integer = 0 To Me.InnerList.Count - 1
					oState = CType(InnerList(index), State)
					If oState.Name = name Then Return oState
				Next
			End Get
		End Property
#End Region
	End Class

End Namespace
