Namespace JALBERIO.FX
  ''' <summary>
  ''' Values run 0 to 1; reordering changes stored values.
  ''' </summary>
  Public Enum eCDBSmsEventTable
    SmsEventHeader
    SmsEventDescriptors

    ' Members the callers use under these names.
    DestinationTable = SmsEventHeader
    MessageTable = SmsEventDescriptors
  End Enum
End Namespace
