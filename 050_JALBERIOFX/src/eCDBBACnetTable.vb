Namespace JALBERIO.FX
  ''' <summary>
  ''' Implicit values 0 and 1; keep the order when adding members.
  ''' </summary>
  Public Enum eCDBBACnetTable
    BACnetFixedTable
    BACnetVariableTable
  End Enum

End Namespace
