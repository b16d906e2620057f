' Base class for all variable types, adding a numeric index and a factor to the name and ID
' inherited from ItemType, plus a typed collection to look them up. The index comes from a
' constructor, from SetIndex within the assembly, or otherwise from parsing the ID. Subclasses
' override NativeType, Size, N2Region and ExistInvalid; the base getters are empty, so each
' returns the default value of its type.
Imports JALBERIO.Common.Items
Imports JALBERIO.FX.Interfaces


Namespace JALBERIO.FX.Types
	Public MustInherit Class VariableType
		Inherits ItemType
		'-------------------------------------------------------------------------------
#Region "Declarations"

		Private miIndex As Integer
		''' <summary>
		''' Tells Index whether miIndex holds a value that was set, since 0 is also a possible
		''' index.
		''' </summary>
		Private mbIndexSet As Boolean
		''' <summary>
		''' Stays 0 when the object is built through a constructor without a factor.
		''' </summary>
		Private mbtFactor As Byte
#End Region

		'-------------------------------------------------------------------------------
#Region "Constructors"

		Public Sub New(ByVal name As String, ByVal ID As String)
			MyBase.New(name, ID)
		End Sub

		Public Sub New(ByVal name As String, ByVal index As Integer)
			MyBase.New(name)
			miIndex = index
			mbIndexSet = True
		End Sub

		Public Sub New(ByVal name As String, ByVal ID As String, ByVal factor As Byte)
			MyBase.New(name, ID)
			mbtFactor = factor
		End Sub

		Public Sub New(ByVal name As String, ByVal index As Integer, ByVal factor As Byte)
			MyBase.New(name)
			miIndex = index
			mbIndexSet = True
			mbtFactor = factor
		End Sub

#End Region

		'-------------------------------------------------------------------------------
#Region "Public Properties"
		''' <summary>
		''' Read from miIndex when set by SetIndex or an index constructor; otherwise parsed from ID,
		''' so ID must then hold a number.
		''' </summary>
		Public ReadOnly Property Index() As Integer
			Get
				If mbIndexSet Then
					Return (miIndex)
				End If
				Return (CInt(ID))
			End Get
		End Property

		Public ReadOnly Property Factor() As Byte
			Get
				Return (mbtFactor)
			End Get
		End Property

#End Region

#Region "Public Overriden Properties"

		''' <summary>
		''' An empty getter returns the default of its return type, so the base Size and N2Region
		''' give 0 and ExistInvalid gives False.
		''' </summary>
		Public Overridable ReadOnly Property NativeType() As JALBERIO.FX.Interfaces.eNativeType
			Get
			End Get
		End Property

		Public Overridable ReadOnly Property Size() As Short
			Get
			End Get
		End Property

		Public Overridable ReadOnly Property N2Region() As Byte
			Get
			End Get
		End Property

		Public Overridable ReadOnly Property ExistInvalid() As Boolean
			Get
			End Get
		End Property
#End Region

		'-------------------------------------------------------------------------------
#Region "Internal Sub"
		Friend Sub SetIndex(ByVal Index As Integer)
			miIndex = Index
			mbIndexSet = True
		End Sub
#End Region
		'-------------------------------------------------------------------------------

	End Class

	Public Class VariableTypes
		Inherits CollectionBase

#Region "Methods"
		Public Sub Add(ByVal type As variableType)
			Me.InnerList.Add(type)
		End Sub

		Public Default ReadOnly Property ITEM(ByVal iIndex As Integer) As VariableType
			Get
				Return (CType(InnerList(iIndex), VariableType))
			End Get
		End Property

		''' <summary>
		''' Returns the first type whose name matches, or Nothing when none does.
		''' </summary>
		Public Default ReadOnly Property Item(ByVal name As String) As VariableType
			Get
				Dim oVarType As VariableType
				For index As Integer = 0 To Me.InnerList.Count - 1
					oVarType = CType(InnerList(index), VariableType)
					If oVarType.Name = name Then
						Item = oVarType
						Exit For
					End If
				Next
			End Get
		End Property

		''' <summary>
		''' The same linear search as the lookup by name, but it compares the ID string; the first
		''' match wins, and Nothing is returned when none matches.
		''' </summary>
		Public ReadOnly Property GetItem(ByVal ID As String) As VariableType
			Get

				Dim oVarType As VariableType
				For index As Integer = 0 To Me.InnerList.Count - 1
					oVarType = CType(InnerList(index), VariableType)
					If oVarType.ID = ID Then
						GetItem = oVarType
						Exit For
					End If
				Next
			End Get
		End Property
#End Region
	End Class

End Namespace
