Namespace JALBERIO.FX
  ''' <summary>
  ''' Fixed_Area is 0, the default for an unset field.
  ''' </summary>
  Public Enum eAreaType
    Fixed_Area
    Variable_Area

    ' Members the callers use under these names.
    GlbFixArea = Fixed_Area
    GlbVarArea = Variable_Area
    RegularArea = Fixed_Area
    VariableArea = Variable_Area
  End Enum
End Namespace
