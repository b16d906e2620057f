' Trend menu commands, each tied by EnumAttribute to its text, grouped as unit choices, sampling
' modes, period and condition actions for all rows, and notification editing.
Imports JALBERIO.Common.Utilities

Friend Enum eTrendMenuItem

	<EnumAttribute("SI")>
	UoMSI

	<EnumAttribute("US")>
	UoMUS

	<EnumAttribute("Periodic sample")>
	PSample

	<EnumAttribute("Log value change")>
	LVChange

	<EnumAttribute("Edit All Sample Period...")>
	EditSamplePeriod

	<EnumAttribute("Set All Start Conditions...")>
	SetStartConditions

	<EnumAttribute("Reset All Start Conditions")>
	ResetStartConditions

	<EnumAttribute("Set All Stop Conditions...")>
	SetStopConditions

	<EnumAttribute("Reset All Stop Conditions")>
	ResetStopConditions

	''' <summary>
	''' The Edit, Set and Reset Condition entries act on a single condition, unlike the All variants
	''' above.
	''' </summary>
	<EnumAttribute("Edit Condition...")>
	EditCondition

	<EnumAttribute("Set Condition...")>
	SetCondition

	<EnumAttribute("Reset Condition")>
	ResetCondition

	<EnumAttribute("Edit Notification...")>
	EditNotification
end Enum
