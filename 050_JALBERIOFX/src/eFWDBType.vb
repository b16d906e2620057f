' Lists four database kinds: CDB 0, DDB 1, SDB 2, ADB 3.
Namespace JALBERIO.FX
  Public Enum eFWDBType
    CDB
    DDB
    SDB
    ADB
  End Enum
End Namespace
