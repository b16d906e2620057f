' Defines items a simulation can read, each giving its context, type and value; inputs also accept
' a value through SetValue, and outputs through UpdateValue.
Namespace JALBERIO.FX
  Public Interface ISimulableItem

    Function GetFWContext() As FWContext

    Function GetTypeInfo() As Common.Types.AbstractType

    Function GetValue() As Common.Types.Value

  End Interface

  Public Interface ISimulableInput : Inherits ISimulableItem
    Sub SetValue(ByVal val As Common.Types.Value)
  End Interface

  Public Interface ISimulableOutput : Inherits ISimulableItem
    Sub UpdateValue(ByVal oVal As Common.Types.Value)
  End Interface

End Namespace
