Namespace JALBERIO.FX.Types
	''' <summary>
	''' Digital signal type whose meaning is the set of named states passed in.
	''' </summary>
	Public Class DigitalType
		Inherits SignalType
		'-------------------------------------------------------------------------------
#Region "Declarations"
		Private moStates As States
#End Region

		'-------------------------------------------------------------------------------
#Region "Constructor"
		Public Sub New(ByVal sID As String, ByVal states As States)
			MyBase.New(sID)
			moStates = states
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
		' Get the current state of this signal for the given value
		' This way we never store the current state and perform the conversion on-the-fly.
		Public Function CurrentState(ByVal val As Short) As State
			' Returns the first state whose Value matches, or Nothing when none does.
			Dim oState As State

			For Each oState In moStates
				If oState.Value = val Then Return oState

			Next

			' Means the given value is out of range
		End Function
	End Class
End Namespace
