''' <summary>
''' Three layout keys, eGbxBufferFull 0, eGbxPeriodicOffload 1 and eGbxPriorities 2, numbered in
''' declared order.
''' </summary>
Friend Enum eUILayout

	eGbxBufferFull
	eGbxPeriodicOffload
	eGbxPriorities

End Enum
