Namespace JALBERIO.FX
  ''' <summary>
  ''' Implicit values 0 and 1; keep the order when adding members.
  ''' </summary>
  Public Enum eCDBBACnetTable
    BACnetFixedTable
    BACnetVariableTable

    ' Members the callers use under these names.
    BACnet = 2
    BACnetMstp = 3
  End Enum

End Namespace
