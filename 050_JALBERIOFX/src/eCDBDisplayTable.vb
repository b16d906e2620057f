' Names the display table sections: header 0, fixed part 1, variable part 2.
Namespace JALBERIO.FX
  Public Enum eCDBDisplayTable
    DisplayHeader
    DisplayFixedPart
    DisplayVariablePart
  End Enum

End Namespace
