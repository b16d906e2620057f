' Names the two SMS event sections: header 0 and descriptors 1.
Namespace JALBERIO.FX
  Public Enum eCDBSmsEventTable
    SmsEventHeader
    SmsEventDescriptors
  End Enum
End Namespace
