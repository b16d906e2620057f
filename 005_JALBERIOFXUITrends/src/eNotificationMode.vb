''' <summary>
''' Two modes with explicit values, Broadcast 0 and Prioritized 1, so their numbers stay fixed even
''' if members are reordered.
''' </summary>
Friend Enum eNotificationMode

	Broadcast = 0
	Prioritized = 1

End Enum
