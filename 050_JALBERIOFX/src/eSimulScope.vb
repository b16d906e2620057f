' Lists five simulation scopes, 0 to 4, ending with NoSimulationScope.
Namespace JALBERIO.FX
  Public Enum eSimulScope
    ObjectSimulation
    MacroSimulation
    DeviceSimulation
    ApplicationSimulation
    NoSimulationScope
  End Enum
End Namespace
