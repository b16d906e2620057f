' Holds SignalType objects in insertion order and finds them by position, by firmware ID together
' with direction, or by name.
Imports JALBERIO.FX.Interfaces

Namespace JALBERIO.FX.Types
	Public Class SignalTypes
		Inherits CollectionBase

#Region "Default Methods"
		Public Sub Add(ByVal signType As SignalType)
			Me.InnerList.Add(signType)
		End Sub

		Public Default ReadOnly Property ITEM(ByVal iIndex As Integer) As SignalType
			Get
				Return (CType(InnerList(iIndex), SignalType))
			End Get
		End Property
#End Region

#Region "Additional Methods"
		''' <summary>
		''' Both the firmware ID and the direction must match, so the same ID can appear once per
		''' direction; the first match is returned, or Nothing.
		''' </summary>
		Public Default ReadOnly Property Item(ByVal signID As Byte, ByVal dir As eDirection) As SignalType
			Get
				Dim oSign As SignalType
				For index As Integer = 0 To Me.InnerList.Count - 1
					oSign = CType(InnerList(index), SignalType)
					If oSign.FwID = signID And oSign.Direction = dir Then Return oSign
				Next
			End Get
		End Property

		''' <summary>
		''' Returns the first signal type with exactly this name, or Nothing.
		''' </summary>
		Public Default ReadOnly Property Item(ByVal name As String) As SignalType
			Get
				Dim oSign As SignalType
				For index As Integer = 0 To Me.InnerList.Count - 1
					oSign = CType(InnerList(index), SignalType)
					If oSign.Name = name Then Return oSign
				Next
			End Get
		End Property
#End Region

	End Class
End Namespace
