' Holds a single member, StringsTable, with value 0.
Namespace JALBERIO.FX
  Public Enum eCDBStringsTable
    StringsTable
  End Enum
End Namespace
