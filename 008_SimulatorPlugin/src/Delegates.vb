' Declares the callback signatures for watch, basket and item-value notifications: added or
' updated watches pass the Watch itself, while basket events pass only a string key.
Imports JALBERIO.FX

Public Delegate Sub AddedWatchHandler(ByVal watch As Watch)
Public Delegate Sub UpdatedWatchHandler(ByVal watch As Watch)
''' <summary>
''' Removal and rename identify a watch by its item together with a basket key.
''' </summary>
Public Delegate Sub RemovedWatchHandler(ByVal item As ISimulableItem, ByVal basketKey As String)
Public Delegate Sub RenamedWatchHandler(ByVal item As ISimulableItem, ByVal basketKey As String)


Public Delegate Sub AddedBasketHandler(ByVal basket As Basket)
Public Delegate Sub SelectedBasketHandler(ByVal key As String)
Public Delegate Sub RenamedBasketHandler(ByVal key As String)
Public Delegate Sub RemovedBasketHandler(ByVal key As String)


Public Delegate Sub ItemValueModifiedHandler(ByVal item As ISimulableInput)
Public Delegate Sub ItemValueVisualizedHandler(ByVal item As ISimulableItem)
