' Distinguishes fixed from variable areas: Fixed_Area is 0 and Variable_Area is 1.
Namespace JALBERIO.FX
  Public Enum eAreaType
    Fixed_Area
    Variable_Area
  End Enum
End Namespace
