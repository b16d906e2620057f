' Exposes two read-only Boolean flags, InternalConnected and ExternalConnected, for connectable
' items.
Namespace JALBERIO.FX
	Public Interface IConnectionItem

		ReadOnly Property InternalConnected() As Boolean
		ReadOnly Property ExternalConnected() As Boolean

	End Interface
End Namespace
